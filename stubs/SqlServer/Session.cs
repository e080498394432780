// Stand-in for SQL Server: one client connection's state (SQLite connection, variables, temp tables, cursors,
// transaction) and the interpreter of T-SQL batches.
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SQLitePCL;

namespace SqlServerStandIn;

/// <summary>Where results go: the TDS writer of a connection, or nowhere (scripts run at start, function bodies).</summary>
public interface ISink
{
    void Result(Result r, bool browse);
    void Done(bool count, long rows, bool select = false);
    void Error(SqlError e);
    void Info(string msg);
}

public class NullSink : ISink
{
    public bool Log;
    public void Result(Result r, bool browse) { }
    public void Done(bool count, long rows, bool select = false) { }
    public void Error(SqlError e) { if (Log) Console.Error.WriteLine("error " + e.Number + ": " + e.Message); }
    public void Info(string msg) { if (Log) Console.Error.WriteLine(msg); }
}

public class Col
{
    public string Name, BaseTable, BaseName; public SqlType Type; public bool Nullable = true, Identity, Key;
}

/// <summary>A result set: columns with T-SQL types and rows of CLR values ready for the wire.</summary>
public class Result
{
    public List<Col> Cols = new();
    public List<object[]> Rows = new();
    public string[] Names, Tables, Origins, Decls;
}

public class ColInfo { public string Name, Table; public SqlType Type; public bool NotNull, Pk, Identity; }

class Var { public SqlType Type; public object Value; }

class Cursor { public SelectStatement Select; public Tx Tx; public List<object[]> Rows; public int Pos; }

enum Flow { Next, Break, Continue, Return }

public class Session : IDisposable
{
    public static string DataPath;
    static int schemaVer;
    static int nextSpid = 51;
    public SqliteConnection Conn;
    sqlite3 Db;
    public ISink Out = new NullSink();
    public bool InProc, NoCount, FmtOnly, Browse;
    readonly Stack<Dictionary<string, Var>> Frames = new();
    readonly Dictionary<string, Cursor> Cursors = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, List<ColInfo>> colCache = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, (TSqlFragment, Tx)> procCache = new();
    readonly HashSet<string> registered = new(StringComparer.OrdinalIgnoreCase);
    int cacheVer = -1;
    long RowCount, FetchStatus = -1; object Identity, ReturnValue;
    public int TranCount; readonly int Spid = Interlocked.Increment(ref nextSpid);

    public Session()
    {
        Conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = DataPath, Pooling = false }.ToString());
        Conn.Open();
        Db = Conn.Handle;
        // The six lines below set fixed values that SQL Server does not have: the busy timeout is
        // 15000 ms, where SQL Server waits for locks with no limit by default.
        raw.sqlite3_db_config(Db, 1013, 0, out _); // no double-quoted string literals: a wrong name is an error
        raw.sqlite3_db_config(Db, 1014, 0, out _);
        raw.sqlite3_busy_timeout(Db, 15000);
        Funcs.Register(this);
        Frames.Push(new());
        ExecSql("PRAGMA journal_mode=WAL");
        ExecSql("CREATE TABLE IF NOT EXISTS __proc (name TEXT PRIMARY KEY COLLATE NOCASE, kind TEXT, body TEXT)");
        foreach (var v in Catalog) ExecSql(v);
    }

    /// <summary>
    /// These views fill the old catalog with fixed values in this stub: crdate is always
    /// '2000-01-01', uid is 1, status is 0, and systypes lists a fixed set of types. SQL Server
    /// reports real creation dates and owners.
    /// </summary>
    static readonly string[] Catalog =
    {
        @"CREATE TEMP VIEW sysobjects AS SELECT t_objid(name) AS id, name COLLATE CI AS name, (CASE type WHEN 'table' THEN 'U' ELSE 'V' END) COLLATE CI AS xtype,
          (CASE type WHEN 'table' THEN 'U' ELSE 'V' END) COLLATE CI AS type, 0 AS parent_obj, 0 AS info, 1 AS uid, 0 AS status, '2000-01-01 00:00:00.000' AS crdate
          FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\_\_%' ESCAPE '\'
          UNION ALL SELECT t_objid(name), name COLLATE CI, kind COLLATE CI, kind COLLATE CI, 0, 0, 1, 0, '2000-01-01 00:00:00.000' FROM main.__proc",
        @"CREATE TEMP VIEW syscolumns AS SELECT t_objid(m.name) AS id, p.name COLLATE CI AS name, p.cid + 1 AS colid, p.cid + 1 AS colorder, t_xtype(p.type) AS xtype,
          t_xtype(p.type) AS xusertype, t_typelen(p.type) AS length, (CASE WHEN p.pk = 1 AND upper(p.type) = 'INTEGER' THEN 1 ELSE 0 END) AS colstat,
          (CASE WHEN p.""notnull"" THEN 0 ELSE 1 END) AS isnullable, 0 AS cdefault, 0 AS number
          FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite%'",
        @"CREATE TEMP VIEW sysindexes AS SELECT t_objid(name) AS id, 1 AS indid, name COLLATE CI AS name, t_rowcount(name) AS rows, t_rowcount(name) AS rowcnt
          FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\_\_%' ESCAPE '\'",
        @"CREATE TEMP VIEW systypes AS SELECT column1 COLLATE CI AS name, column2 AS xtype, column2 AS xusertype, column3 AS length FROM (VALUES ('int',56,4),('bigint',127,8),
          ('smallint',52,2),('tinyint',48,1),('bit',104,1),('float',62,8),('real',59,4),('decimal',106,17),('numeric',108,17),('money',60,8),('datetime',61,8),
          ('char',175,8000),('varchar',167,8000),('nchar',239,8000),('nvarchar',231,8000),('text',35,16),('ntext',99,16),('image',34,16),('varbinary',165,8000),
          ('uniqueidentifier',36,16),('sysname',231,256))"
    };

    public void Dispose() { try { Conn.Close(); Conn.Dispose(); } catch { } }

    /// <summary>RESETCONNECTION: temp tables, cursors, variables, options and open transaction go.</summary>
    public void Reset(bool keepTran)
    {
        if (!keepTran) { if (raw.sqlite3_get_autocommit(Db) == 0) try { ExecSql("ROLLBACK"); } catch (SqlError) { } TranCount = 0; }
        foreach (var t in TempTables()) ExecSql("DROP TABLE temp." + Tx.Q(t));
        Cursors.Clear(); Frames.Clear(); Frames.Push(new()); NoCount = FmtOnly = Browse = false; Identity = null; RowCount = 0;
        Interlocked.Increment(ref schemaVer);
    }

    // ---------------------------------------------------------------- transactions (TM requests and BEGIN TRAN)

    public void Begin() { if (TranCount++ == 0 && raw.sqlite3_get_autocommit(Db) == 1) ExecSql("BEGIN IMMEDIATE"); }
    public void Commit() { if (TranCount > 0 && --TranCount == 0 && raw.sqlite3_get_autocommit(Db) == 0) ExecSql("COMMIT"); }
    public void Rollback() { TranCount = 0; if (raw.sqlite3_get_autocommit(Db) == 0) ExecSql("ROLLBACK"); }

    // ---------------------------------------------------------------- SQLite access

    sqlite3_stmt Prepare(string sql)
    {
        if (raw.sqlite3_prepare_v2(Db, sql, out var st) != raw.SQLITE_OK) throw Err(sql);
        int n = raw.sqlite3_bind_parameter_count(st);
        for (int i = 1; i <= n; i++)
        {
            var name = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string();
            object v = name == null ? null : GetVar(name).Value;
            switch (v)
            {
                case null: raw.sqlite3_bind_null(st, i); break;
                case long l: raw.sqlite3_bind_int64(st, i, l); break;
                case double d: raw.sqlite3_bind_double(st, i, d); break;
                case byte[] b: raw.sqlite3_bind_blob(st, i, b); break;
                default: raw.sqlite3_bind_text(st, i, Conv.ToStr(v)); break;
            }
        }
        return st;
    }

    SqlError Err(string sql)
    {
        var m = raw.sqlite3_errmsg(Db).utf8_to_string() ?? "error";
        if (Program.Verbose) Console.Error.WriteLine("sqlite: " + m + " in: " + sql);
        if (m.StartsWith("no such table: ")) return new SqlError(208, $"Invalid object name '{m[15..].Replace("main.", "").Replace("temp.", "")}'.");
        if (m.StartsWith("no such column: ")) return new SqlError(207, $"Invalid column name '{m[16..].Split('.').Last()}'.");
        // Any SQLite UNIQUE failure becomes error 2627 with a PRIMARY KEY message here, even when
        // a unique index caused it. SQL Server raises 2601 for unique indexes and names the
        // violated constraint.
        if (m.StartsWith("UNIQUE constraint failed")) return new SqlError(2627, $"Violation of PRIMARY KEY constraint. Cannot insert duplicate key ({m}). The statement has been terminated.", 14);
        if (m.StartsWith("NOT NULL constraint failed: ")) { var p = m[28..].Split('.'); return new SqlError(515, $"Cannot insert the value NULL into column '{p.Last()}', table '{p.First()}'; column does not allow nulls. INSERT fails."); }
        if (m.Contains("already exists")) return new SqlError(2714, $"There is already an object named '{m.Split(' ').Reverse().Skip(2).FirstOrDefault()?.Trim('"')}' in the database.");
        return new SqlError(50000, m);
    }

    bool Step(sqlite3_stmt st, string sql)
    {
        int rc = raw.sqlite3_step(st);
        if (rc == raw.SQLITE_ROW) return true;
        if (rc == raw.SQLITE_DONE) return false;
        throw Err(sql);
    }

    /// <summary>Runs one SQLite statement that returns rows; values stay in SQLite form.</summary>
    public Result Query(string sql)
    {
        var st = Prepare(sql);
        try
        {
            int n = raw.sqlite3_column_count(st);
            var r = new Result { Names = new string[n], Tables = new string[n], Origins = new string[n], Decls = new string[n] };
            for (int i = 0; i < n; i++)
            {
                r.Names[i] = raw.sqlite3_column_name(st, i).utf8_to_string();
                r.Tables[i] = raw.sqlite3_column_table_name(st, i).utf8_to_string();
                r.Origins[i] = raw.sqlite3_column_origin_name(st, i).utf8_to_string();
                r.Decls[i] = raw.sqlite3_column_decltype(st, i).utf8_to_string();
            }
            while (Step(st, sql))
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                    row[i] = raw.sqlite3_column_type(st, i) switch
                    {
                        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
                        raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
                        raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
                        raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
                        _ => null
                    };
                r.Rows.Add(row);
            }
            return r;
        }
        finally { raw.sqlite3_finalize(st); }
    }

    /// <summary>Runs one SQLite statement without rows; returns the number of rows changed.</summary>
    public long ExecSql(string sql)
    {
        var st = Prepare(sql);
        try { while (Step(st, sql)) { } return raw.sqlite3_changes(Db); }
        finally { raw.sqlite3_finalize(st); }
    }

    public object Scalar(string sql) { var r = Query(sql); return r.Rows.Count > 0 && r.Rows[0].Length > 0 ? r.Rows[0][0] : null; }

    object Lit(string s) => "'" + s.Replace("'", "''") + "'";

    /// <summary>Gives a query's columns their T-SQL types and names, and converts the values for the wire.</summary>
    public Result Finish(Result r, Tx tx)
    {
        int n = r.Names.Length;
        for (int i = 0; i < n; i++)
        {
            var c = new Col { Name = r.Names[i] ?? "" };
            bool notNull = false;
            if (r.Tables[i] != null && Columns(r.Tables[i]).FirstOrDefault(x => string.Equals(x.Name, r.Origins[i], StringComparison.OrdinalIgnoreCase)) is { } ci)
            {
                c.Type = ci.Type; notNull = ci.NotNull; c.Identity = ci.Identity; c.Key = ci.Pk; c.BaseTable = ci.Table; c.BaseName = ci.Name;
                if (string.Equals(c.Name, ci.Name, StringComparison.OrdinalIgnoreCase)) c.Name = ci.Name;
            }
            if (c.Type == null && tx != null && tx.Out.TryGetValue(c.Name.ToLowerInvariant(), out var t)) c.Type = t;
            c.Type ??= SqlType.Parse(r.Decls[i]) ?? r.Rows.Select(x => Conv.TypeOfValue(x[i])).FirstOrDefault(x => x != null) ?? SqlType.Int;
            if (c.Name.StartsWith("__nc")) c.Name = "";
            object[] vals = new object[r.Rows.Count];
            try { for (int j = 0; j < vals.Length; j++) vals[j] = Conv.ToWire(r.Rows[j][i], c.Type); }
            catch (Exception) when (c.Type.Name != "nvarchar")
            {
                c.Type = c.Type.Name == "int" && r.Rows.All(x => x[i] is long or null) ? SqlType.BigInt : r.Rows.Any(x => x[i] is byte[]) ? SqlType.Binary : SqlType.Text;
                for (int j = 0; j < vals.Length; j++) vals[j] = Conv.ToWire(r.Rows[j][i], c.Type);
            }
            if (c.Type.Len > 0 && vals.Any(v => v is string s && s.Length > c.Type.Len || v is byte[] b && b.Length > c.Type.Len)) c.Type = c.Type with { Len = -1 };
            c.Nullable = !notNull || vals.Any(v => v == null);
            for (int j = 0; j < vals.Length; j++) r.Rows[j][i] = vals[j];
            r.Cols.Add(c);
        }
        return r;
    }

    // ---------------------------------------------------------------- schema

    void Invalidate() => Interlocked.Increment(ref schemaVer);

    /// <summary>The columns of a table or view (temp tables first, as SQLite resolves names), or an empty list.</summary>
    public List<ColInfo> Columns(string table)
    {
        if (cacheVer != schemaVer) { colCache.Clear(); cacheVer = schemaVer; }
        if (colCache.TryGetValue(table, out var l)) return l;
        l = new();
        var name = Scalar($"SELECT name FROM temp.sqlite_master WHERE name = {Lit(table)} COLLATE NOCASE UNION ALL SELECT name FROM main.sqlite_master WHERE name = {Lit(table)} COLLATE NOCASE") as string ?? table;
        foreach (var row in Query($"PRAGMA table_info({Tx.Q(name)})").Rows)
        {
            string type = row[2] as string ?? "";
            l.Add(new ColInfo
            {
                Name = (string)row[1], Table = name, Type = SqlType.Parse(type) ?? (type == "" ? null : SqlType.NVarChar), NotNull = (long)row[3] != 0,
                Pk = (long)row[5] > 0, Identity = (long)row[5] == 1 && type.Equals("INTEGER", StringComparison.OrdinalIgnoreCase)
            });
        }
        return colCache[table] = l;
    }

    public Dictionary<string, SqlType> ColumnTypes(string table)
    {
        var d = new Dictionary<string, SqlType>(StringComparer.OrdinalIgnoreCase);
        foreach (var c in Columns(table)) d.TryAdd(c.Name, c.Type);
        return d;
    }

    static string Clean(string name)
    {
        name = (name ?? "").Replace("[", "").Replace("]", "").Trim();
        if (name.StartsWith("tempdb..", StringComparison.OrdinalIgnoreCase)) name = name[8..];
        int dot = name.LastIndexOf('.');
        return dot >= 0 ? name[(dot + 1)..] : name;
    }

    public object ObjectId(string name)
    {
        name = Clean(name);
        var sql = name.StartsWith("#") ? $"SELECT name FROM temp.sqlite_master WHERE name = {Lit(name)} COLLATE NOCASE"
            : $"SELECT name FROM main.sqlite_master WHERE name = {Lit(name)} COLLATE NOCASE AND type IN ('table','view') UNION ALL SELECT name FROM main.__proc WHERE name = {Lit(name)}";
        return Scalar(sql) is string n ? Funcs.ObjId(n) : null;
    }

    public object ObjectProperty(long? id, string prop)
    {
        if (id == null) return null;
        foreach (var row in Query("SELECT name, type FROM main.sqlite_master WHERE type IN ('table','view') UNION ALL SELECT name, kind FROM main.__proc").Rows)
            if (Funcs.ObjId((string)row[0]) == id)
            {
                var k = (string)row[1];
                return prop.ToLowerInvariant() switch
                {
                    "isusertable" or "istable" => k == "table" ? 1L : 0L, "isview" => k == "view" ? 1L : 0L, "isprocedure" => k == "P" ? 1L : 0L,
                    "isscalarfunction" => k == "FN" ? 1L : 0L, "ismsshipped" or "issystemtable" => 0L, _ => null
                };
            }
        return null;
    }

    public object ColLength(string table, string col)
    {
        var c = Columns(Clean(table)).FirstOrDefault(x => string.Equals(x.Name, col, StringComparison.OrdinalIgnoreCase));
        if (c == null) return null;
        // Every decimal gives 17 and every max-length column gives 16 in this stub. SQL Server's
        // COL_LENGTH gives 5 to 17 bytes for decimal, by precision, and -1 for (max) columns.
        return c.Type?.Name switch { "int" or "real" => 4L, "bigint" or "float" or "datetime" => 8L, "smallint" => 2L, "tinyint" or "bit" => 1L, "decimal" => 17L, "uniqueidentifier" => 16L, _ => c.Type == null || c.Type.Len < 0 ? 16L : (long)c.Type.Len };
    }

    public object GlobalVar(string name) => name.ToLowerInvariant() switch
    {
        "@@rowcount" => RowCount, "@@identity" => Identity, "@@fetch_status" => FetchStatus, "@@trancount" => (long)TranCount, "@@spid" => (long)Spid,
        "@@version" => "Microsoft SQL Server stand-in (SQLite " + raw.sqlite3_libversion().utf8_to_string() + ")", "@@servername" => "127.0.0.1", "@@datefirst" => 7L,
        "@@language" => "us_english", "@@max_precision" => 38L, _ => 0L
    };

    // ---------------------------------------------------------------- variables

    Var GetVar(string name)
    {
        if (Frames.Peek().TryGetValue(name.ToLowerInvariant(), out var v)) return v;
        throw new SqlError(137, $"Must declare the scalar variable \"{name}\".", 15);
    }
    public SqlType VarType(string name) => Frames.Peek().TryGetValue(name.ToLowerInvariant(), out var v) ? v.Type : null;
    void Declare(string name, SqlType t, object value) => Frames.Peek()[name.ToLowerInvariant()] = new Var { Type = t, Value = Conv.ToStore(value, t) };
    void Assign(string name, object value) { var v = GetVar(name); v.Value = Conv.ToStore(value, v.Type); }

    /// <summary>Declares the values of an RPC call (sp_executesql parameters) in a new frame.</summary>
    public void PushFrame(IEnumerable<(string name, SqlType type, object value)> vars)
    {
        var f = new Dictionary<string, Var>();
        foreach (var (n, t, v) in vars) f[n.ToLowerInvariant()] = new Var { Type = t, Value = Conv.ToStore(v, t) };
        Frames.Push(f);
    }
    public void PopFrame() { if (Frames.Count > 1) Frames.Pop(); }

    object Eval(ScalarExpression e, Tx tx) => e switch
    {
        null or NullLiteral => null,
        IntegerLiteral i when long.TryParse(i.Value, out var l) => l,
        StringLiteral s => s.Value,
        VariableReference v => GetVar(v.Name).Value,
        _ => Scalar("SELECT " + tx.X(e))
    };

    bool Cond(BooleanExpression b, Tx tx) => Scalar("SELECT CASE WHEN " + tx.X(b) + " THEN 1 ELSE 0 END") is long l && l == 1;

    // ---------------------------------------------------------------- batches

    public static (TSqlFragment, string) Parse(string text)
    {
        var f = new TSql160Parser(true).Parse(new StringReader(text), out var errs);
        if (errs.Count > 0 && (text.Contains("*=") || text.Contains("=*")))
        {
            var f2 = new TSql80Parser(true).Parse(new StringReader(text), out var errs2);
            if (errs2.Count == 0) return (f2, null);
        }
        return errs.Count > 0 ? (null, $"Incorrect syntax: {errs[0].Message} (line {errs[0].Line})") : (f, null);
    }

    /// <summary>Runs a T-SQL batch; errors go to the sink as ERROR tokens and stop the batch. Returns false on error.</summary>
    public bool RunBatch(string text)
    {
        try
        {
            var (f, err) = Parse(text);
            if (f == null) throw new SqlError(102, err, 15);
            RunScript(f, new Tx(this, f));
            return true;
        }
        catch (SqlError e) { Out.Error(e); return false; }
        catch (Exception e) { if (Program.Verbose) Console.Error.WriteLine(e); Out.Error(new SqlError(50000, e.Message)); return false; }
    }

    Flow RunScript(TSqlFragment f, Tx tx)
    {
        foreach (var b in ((TSqlScript)f).Batches)
            foreach (var st in b.Statements)
                if (Exec(st, tx) == Flow.Return) return Flow.Return;
        return Flow.Next;
    }

    Flow Block(IEnumerable<TSqlStatement> list, Tx tx)
    {
        foreach (var st in list) { var r = Exec(st, tx); if (r != Flow.Next) return r; }
        return Flow.Next;
    }

    void Done(long n) => Out.Done(!NoCount, n);

    Flow Exec(TSqlStatement st, Tx tx)
    {
        if (Program.Verbose) Console.Error.WriteLine("exec " + st.GetType().Name);
        switch (st)
        {
            case SelectStatement s: DoSelect(s, tx); break;
            case InsertStatement i: DoInsert(i.InsertSpecification, tx); break;
            case UpdateStatement u: DoUpdate(u.UpdateSpecification, tx); break;
            case DeleteStatement d: DoDelete(d.DeleteSpecification, tx); break;
            case BeginEndBlockStatement b: return Block(b.StatementList.Statements, tx);
            case IfStatement i:
                if (Cond(i.Predicate, tx)) return Exec(i.ThenStatement, tx);
                return i.ElseStatement != null ? Exec(i.ElseStatement, tx) : Flow.Next;
            case WhileStatement w:
                for (int guard = 0; Cond(w.Predicate, tx); guard++)
                {
                    // This stub throws after ten million iterations of a WHILE loop. SQL Server
                    // sets no such limit.
                    if (guard > 10_000_000) throw new SqlError(50000, "WHILE loop ran too long");
                    var r = Exec(w.Statement, tx);
                    if (r == Flow.Break) break;
                    if (r == Flow.Return) return r;
                }
                break;
            case BreakStatement: return Flow.Break;
            case ContinueStatement: return Flow.Continue;
            case ReturnStatement r: ReturnValue = r.Expression != null ? Eval(r.Expression, tx) : 0L; return Flow.Return;
            case DeclareVariableStatement dv:
                foreach (var d in dv.Declarations)
                    Declare(d.VariableName.Value, d.DataType == null ? null : SqlType.Parse(tx.TypeText(d.DataType)), d.Value != null ? Eval(d.Value, tx) : null);
                break;
            case SetVariableStatement sv:
                {
                    if (sv.CursorDefinition != null) throw new SqlError(50000, "cursor variables are not supported by the stand-in");
                    if (sv.AssignmentKind == AssignmentKind.Equals) Assign(sv.Variable.Name, Eval(sv.Expression, tx));
                    else
                    {
                        var op = sv.AssignmentKind switch { AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => "%" };
                        var v = sv.Variable.Name.ToLowerInvariant();
                        Assign(v, Scalar(op == "+" ? $"SELECT t_add({v}, {tx.X(sv.Expression)})" : $"SELECT {v} {op} ({tx.X(sv.Expression)})"));
                    }
                    RowCount = 1;
                    break;
                }
            case PredicateSetStatement ps:
                if (ps.Options.HasFlag(SetOptions.NoCount)) NoCount = ps.IsOn;
                if (ps.Options.HasFlag(SetOptions.FmtOnly)) FmtOnly = ps.IsOn;
                if (ps.Options.HasFlag(SetOptions.NoBrowsetable)) Browse = ps.IsOn;
                break;
            // These statements are accepted and do nothing here. SQL Server acts on them: SET
            // ROWCOUNT limits rows, SET IDENTITY_INSERT allows explicit identity values, DROP
            // INDEX removes the index, WAITFOR delays and USE switches database.
            case SetCommandStatement or SetTransactionIsolationLevelStatement or SetIdentityInsertStatement or SetTextSizeStatement or SetRowCountStatement
                or SetErrorLevelStatement or SetStatisticsStatement or SetOffsetsStatement or UseStatement or SetOnOffStatement or DropIndexStatement or WaitForStatement:
                break;
            case PrintStatement p: Out.Info(Conv.ToStr(Eval(p.Expression, tx)) ?? ""); break;
            case RaiseErrorStatement re: RaiseError(re, tx); break;
            case ExecuteStatement ex: return DoExecute(ex.ExecuteSpecification, tx);
            case CreateTableStatement ct: CreateTable(Tx.Name(ct.SchemaObjectName), ct.Definition, tx); break;
            case DeclareTableVariableStatement tv:
                {
                    var n = tv.Body.VariableName.Value.ToLowerInvariant();
                    ExecSql($"DROP TABLE IF EXISTS temp.{Tx.Q(n)}");
                    CreateTable(n, tv.Body.Definition, tx);
                    break;
                }
            case AlterTableAddTableElementStatement at:
                foreach (var d in at.Definition.ColumnDefinitions) ExecSql($"ALTER TABLE {Tx.Q(Tx.Name(at.SchemaObjectName))} ADD COLUMN {ColDef(d, tx, false, true)}");
                Invalidate(); break;
            case AlterTableDropTableElementStatement dt:
                // Only dropped columns take effect. Dropped constraints are ignored in this stub,
                // unlike SQL Server, which removes them.
                foreach (var e in dt.AlterTableDropTableElements.Where(e => e.TableElementType == TableElementType.Column))
                    ExecSql($"ALTER TABLE {Tx.Q(Tx.Name(dt.SchemaObjectName))} DROP COLUMN {Tx.Q(e.Name.Value)}");
                Invalidate(); break;
            case AlterTableStatement: break; // constraints and column changes: SQLite keeps the table as it is
            case DropTableStatement dt: DropObjects(dt.Objects, dt.IsIfExists, "TABLE"); break;
            case DropViewStatement dv: DropObjects(dv.Objects, dv.IsIfExists, "VIEW"); break;
            case CreateViewStatement cv: CreateView(cv, tx); break;
            case AlterViewStatement av: ExecSql($"DROP VIEW IF EXISTS {Tx.Q(Tx.Name(av.SchemaObjectName))}"); CreateView(av, tx); break;
            case CreateIndexStatement ci:
                // Because of IF NOT EXISTS, an index name that already exists is silently skipped
                // here. SQL Server raises an error for a duplicate index name on the same table.
                ExecSql($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX IF NOT EXISTS {Tx.Q(Tx.Name(ci.OnName) + "_" + ci.Name.Value)} ON {Tx.Q(Tx.Name(ci.OnName))} ({string.Join(", ", ci.Columns.Select(c => Tx.Q(c.Column.MultiPartIdentifier.Identifiers[^1].Value)))})");
                break;
            // TRUNCATE TABLE deletes the rows but leaves sqlite_sequence alone, so identity values
            // carry on from the old maximum. SQL Server's TRUNCATE TABLE resets the identity to
            // its seed.
            case TruncateTableStatement tt: ExecSql($"DELETE FROM {Tx.Q(Tx.Name(tt.TableName))}"); break;
            case ProcedureStatementBody or FunctionStatementBody: SaveProc(st, tx); break;
            case DropProcedureStatement or DropFunctionStatement:
                foreach (var o in ((DropObjectsStatement)st).Objects) ExecSql($"DELETE FROM main.__proc WHERE name = {Lit(Tx.Name(o))}");
                Invalidate(); break;
            case DeclareCursorStatement dc: Cursors[dc.Name.Value] = new Cursor { Select = dc.CursorDefinition.Select, Tx = tx }; break;
            case OpenCursorStatement oc:
                {
                    var c = GetCursor(oc.Cursor);
                    c.Rows = Query(c.Tx.TopQuery(c.Select.QueryExpression)).Rows; c.Pos = 0; RowCount = c.Rows.Count;
                    break;
                }
            case FetchCursorStatement fc:
                {
                    var c = GetCursor(fc.Cursor);
                    if (c.Rows == null) throw new SqlError(16917, "Cursor is not open.");
                    var o = fc.FetchType?.Orientation ?? FetchOrientation.Next;
                    // FETCH ABSOLUTE and RELATIVE fall into the default arm and act as NEXT here.
                    // In SQL Server they move to the given row number or offset.
                    int p = o switch { FetchOrientation.First => 0, FetchOrientation.Last => c.Rows.Count - 1, FetchOrientation.Prior => c.Pos - 2, _ => c.Pos };
                    if (p >= 0 && p < c.Rows.Count)
                    {
                        for (int i = 0; i < fc.IntoVariables.Count; i++) Assign(fc.IntoVariables[i].Name, c.Rows[p][i]);
                        FetchStatus = 0; c.Pos = p + 1;
                    }
                    else { FetchStatus = -1; c.Pos = Math.Clamp(p, 0, c.Rows.Count) + (p >= c.Rows.Count ? 1 : 0); }
                    break;
                }
            case CloseCursorStatement cc: GetCursor(cc.Cursor).Rows = null; break;
            case DeallocateCursorStatement dc: Cursors.Remove(dc.Cursor.Name.Value); break;
            case BeginTransactionStatement: Begin(); break;
            case CommitTransactionStatement: Commit(); break;
            // A savepoint name on ROLLBACK is ignored, so the whole transaction is rolled back.
            // SQL Server rolls back only to the named savepoint and keeps @@TRANCOUNT.
            case RollbackTransactionStatement: Rollback(); break;
            // SAVE TRANSACTION does nothing in this stub. SQL Server records a savepoint that a
            // later ROLLBACK can return to.
            case SaveTransactionStatement: break;
            case BackupDatabaseStatement bk:
                {
                    // BACKUP DATABASE x TO DISK = 'file': a copy of the data file
                    var file = Conv.ToStr(Eval(bk.Devices[0].PhysicalDevice, tx));
                    // Any existing backup file is replaced with a fresh copy here. SQL Server's
                    // BACKUP, by default, appends a new backup set to an existing file.
                    if (File.Exists(file)) File.Delete(file);
                    ExecSql($"VACUUM INTO {Lit(file)}");
                    break;
                }
            case RestoreStatement rs:
                {
                    // RESTORE DATABASE x FROM DISK = 'file' WITH REPLACE: the data file's content is replaced by the copy's
                    var file = Conv.ToStr(Eval(rs.Devices[0].PhysicalDevice, tx));
                    if (!File.Exists(file)) throw new SqlError(3201, $"Cannot open backup device '{file}'. Operating system error 2(The system cannot find the file specified.).");
                    using (var src = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Mode = SqliteOpenMode.ReadOnly, Pooling = false }.ToString()))
                    { src.Open(); src.BackupDatabase(Conn); }
                    Invalidate();
                    break;
                }
            case TryCatchStatement tc:
                try { return Block(tc.TryStatements.Statements, tx); }
                catch (SqlError) { return Block(tc.CatchStatements.Statements, tx); }
            default: throw new SqlError(50000, $"The SQL Server stand-in does not run {st.GetType().Name} statements.");
        }
        return Flow.Next;
    }

    Cursor GetCursor(CursorId id) => Cursors.TryGetValue(id.Name.Value, out var c) ? c : throw new SqlError(16916, $"A cursor with the name '{id.Name.Value}' does not exist.");

    void RaiseError(RaiseErrorStatement re, Tx tx)
    {
        var first = Eval(re.FirstParameter, tx);
        var args = re.OptionalParameters.Select(p => Eval(p, tx)).ToList();
        string msg = Conv.ToStr(first) ?? "";
        // A numeric message id becomes the text "Error n" in this stub. SQL Server looks the
        // number up in sys.messages and fails if it is not there.
        if (first is long num) msg = $"Error {num}";
        int k = 0;
        msg = System.Text.RegularExpressions.Regex.Replace(msg, @"%[-+ 0#]*\d*(?:\.\d+)?[hl]?[dsiuxXo]", m => k < args.Count ? Conv.ToStr(args[k++]) ?? "(null)" : m.Value);
        int sev = (int)(Conv.ToLong(Eval(re.SecondParameter, tx)) ?? 16);
        // An error of severity 11 or more is only sent to the sink here. The batch goes on, and an
        // enclosing TRY does not pass control to CATCH. In SQL Server, such a RAISERROR inside TRY
        // jumps to the CATCH block.
        if (sev < 11) Out.Info(msg); else Out.Error(new SqlError(first is long n2 ? (int)n2 : 50000, msg, (byte)Math.Min(sev, 25)));
    }

    // ---------------------------------------------------------------- SELECT / INSERT / UPDATE / DELETE

    void DoSelect(SelectStatement s, Tx tx)
    {
        string sql = tx.TopQuery(s.QueryExpression);
        if (s.Into != null) { SelectInto(Tx.Name(s.Into), sql, tx); return; }
        if (tx.SetVars != null && s.QueryExpression is QuerySpecification qs && SelfAssign(qs, tx)) return;
        var r = Query(sql);
        if (tx.SetVars != null)
        {
            foreach (var row in r.Rows)
                for (int i = 0; i < tx.SetVars.Count && i < row.Length; i++)
                {
                    var v = tx.SetVars[i];
                    if (v.EndsWith("+")) { v = v[..^1]; Assign(v, Conv.ToStr(GetVar(v).Value) + Conv.ToStr(row[i])); } else Assign(v, row[i]);
                }
            RowCount = r.Rows.Count;
            return;
        }
        Finish(r, tx);
        RowCount = r.Rows.Count;
        if (FmtOnly) r.Rows.Clear();
        Out.Result(r, Browse);
        Out.Done(!NoCount, r.Rows.Count, true);
    }

    class Refs : TSqlFragmentVisitor
    {
        public List<ColumnReferenceExpression> Cols = new(); public HashSet<string> Vars = new();
        public override void Visit(ColumnReferenceExpression c) => Cols.Add(c);
        public override void Visit(VariableReference v) => Vars.Add(v.Name.ToLowerInvariant());
    }

    /// <summary>SELECT @s = @s + col FROM ... ORDER BY ...: each row sees the value the previous row left, so the
    /// expressions are evaluated row by row over the rows of the query.</summary>
    bool SelfAssign(QuerySpecification q, Tx tx)
    {
        var sets = q.SelectElements.OfType<SelectSetVariable>().ToList();
        var refs = new Refs(); foreach (var e in sets) e.Expression.Accept(refs);
        if (!sets.Any(e => refs.Vars.Contains(e.Variable.Name.ToLowerInvariant()))) return false;
        var cols = refs.Cols.Where(c => c.ColumnType == ColumnType.Regular).ToList();
        var rows = Query(tx.QueryWith(q, cols.Count == 0 ? "1" : string.Join(", ", cols.Select((c, k) => tx.X(c) + " AS __r" + k)))).Rows;
        tx.Subst = cols.Select((c, k) => (c, k)).ToDictionary(x => (TSqlFragment)x.c, x => "@__r" + x.k);
        try
        {
            foreach (var row in rows)
            {
                Frames.Push(new Dictionary<string, Var>(Frames.Peek()));
                try
                {
                    for (int k = 0; k < cols.Count; k++) Frames.Peek()["@__r" + k] = new Var { Value = row[k] };
                    foreach (var e in sets) Assign(e.Variable.Name, Scalar("SELECT " + (e.AssignmentKind == AssignmentKind.AddEquals ? $"t_add({e.Variable.Name.ToLowerInvariant()}, {tx.X(e.Expression)})" : tx.X(e.Expression))));
                }
                finally { Frames.Pop(); }
            }
        }
        finally { tx.Subst = null; }
        RowCount = rows.Count;
        return true;
    }

    static string Decl(SqlType t) => t.Name switch
    {
        "decimal" => $"decimal({t.Prec},{t.Scale})", "nvarchar" => (t.Len < 0 ? "ntext" : $"nvarchar({t.Len})") + " COLLATE CI",
        "varbinary" => t.Len < 0 ? "image" : $"varbinary({t.Len})", "uniqueidentifier" => "uniqueidentifier COLLATE CI", _ => t.Name
    };

    void SelectInto(string table, string sql, Tx tx)
    {
        var r = Finish(Query(sql), tx);
        var names = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        // A missing or repeated column name becomes Column1, Column2 and so on here. SQL Server's
        // SELECT INTO fails when a column has no name or a name repeats.
        var cols = r.Cols.Select((c, i) => c.Name == "" || !names.Add(c.Name) ? $"Column{i + 1}" : c.Name).ToList();
        ExecSql($"CREATE {(table.StartsWith("#") ? "TEMP " : "")}TABLE {Tx.Q(table)} ({string.Join(", ", cols.Select((c, i) => Tx.Q(c) + " " + Decl(r.Cols[i].Type)))})");
        Invalidate();
        InsertRows(table, cols, r.Rows.Select(row => row.Select((v, i) => Conv.ToStore(v, r.Cols[i].Type)).ToArray()));
        RowCount = r.Rows.Count;
        Done(r.Rows.Count);
    }

    void InsertRows(string table, List<string> cols, IEnumerable<object[]> rows)
    {
        var sql = $"INSERT INTO {Tx.Q(table)} ({string.Join(", ", cols.Select(Tx.Q))}) VALUES ({string.Join(", ", cols.Select((_, i) => "@__p" + i))})";
        foreach (var row in rows)
        {
            Frames.Push(new Dictionary<string, Var>(Frames.Peek()));
            try { for (int i = 0; i < cols.Count; i++) Frames.Peek()["@__p" + i] = new Var { Value = row[i] }; ExecSql(sql); }
            finally { Frames.Pop(); }
        }
    }

    /// <summary>A value stored into a column: dates in the stored form, numbers converted as T-SQL does ('' is 0).</summary>
    static string Wrap(string sql, SqlType t) => t?.Name switch
    {
        "datetime" => $"t_dt({sql})",
        "decimal" => $"t_convert('decimal({t.Prec},{t.Scale})', {sql})",
        "int" or "bigint" or "smallint" or "tinyint" or "bit" or "float" or "real" => $"t_convert('{t.Name}', {sql})",
        _ => sql
    };

    void DoInsert(InsertSpecification ins, Tx tx)
    {
        string table = TargetName(ins.Target);
        var all = Columns(table);
        if (all.Count == 0) throw new SqlError(208, $"Invalid object name '{table}'.");
        var cols = ins.Columns.Count > 0 ? ins.Columns.Select(c => c.MultiPartIdentifier.Identifiers[^1].Value).ToList() : all.Where(c => !c.Identity).Select(c => c.Name).ToList();
        var types = cols.Select(c => all.FirstOrDefault(x => string.Equals(x.Name, c, StringComparison.OrdinalIgnoreCase))?.Type).ToList();
        string head = $"INSERT INTO {Tx.Q(table)} ({string.Join(", ", cols.Select(Tx.Q))}) ", sql;
        tx.PushScope(table, null);
        try
        {
            switch (ins.InsertSource)
            {
                case ValuesInsertSource v when v.IsDefaultValues: sql = $"INSERT INTO {Tx.Q(table)} DEFAULT VALUES"; break;
                case ValuesInsertSource v:
                    sql = head + "VALUES " + string.Join(", ", v.RowValues.Select(rv => "(" + string.Join(", ", rv.ColumnValues.Select((e, i) => Wrap(tx.X(e), i < types.Count ? types[i] : null))) + ")"));
                    break;
                case SelectInsertSource s:
                    {
                        var q = tx.TopQuery(s.Select);
                        sql = !types.Any(t => t != null && !t.IsString) ? head + q
                            : $"WITH __q({string.Join(", ", cols.Select((_, i) => "c" + i))}) AS ({q}) " + head + "SELECT " + string.Join(", ", cols.Select((_, i) => Wrap("c" + i, types[i]))) + " FROM __q";
                        break;
                    }
                case ExecuteInsertSource e:
                    {
                        var cap = new Capture(); var save = Out; Out = cap;
                        try { DoExecute(e.Execute, tx); } finally { Out = save; }
                        if (cap.Err != null) throw cap.Err;
                        var rows = cap.First?.Rows ?? new();
                        InsertRows(table, cols, rows.Select(row => row.Select((v, i) => Conv.ToStore(v, i < types.Count ? types[i] : null)).ToArray()));
                        RowCount = rows.Count; Done(rows.Count);
                        return;
                    }
                default: throw new SqlError(50000, "INSERT source not supported by the stand-in");
            }
        }
        finally { tx.PopScope(); }
        long n = ExecSql(sql);
        RowCount = n;
        if (all.Any(c => c.Identity) && n > 0) Identity = raw.sqlite3_last_insert_rowid(Db);
        Done(n);
    }

    static string TargetName(TableReference t) => t switch
    {
        NamedTableReference n => Tx.Name(n.SchemaObject),
        VariableTableReference v => v.Variable.Name.ToLowerInvariant(),
        _ => throw new SqlError(50000, "This kind of target is not supported by the stand-in")
    };

    /// <summary>Finds the table an UPDATE/DELETE target names: an alias or a table in the FROM clause.</summary>
    static (string table, string alias) Target(string name, FromClause from)
    {
        var refs = new List<NamedTableReference>();
        void Walk(TableReference r) { if (r is NamedTableReference n) refs.Add(n); else if (r is JoinTableReference j) { Walk(j.FirstTableReference); Walk(j.SecondTableReference); } else if (r is JoinParenthesisTableReference p) Walk(p.Join); }
        if (from != null) foreach (var r in from.TableReferences) Walk(r);
        var hit = refs.FirstOrDefault(n => n.Alias != null && string.Equals(n.Alias.Value, name, StringComparison.OrdinalIgnoreCase))
            ?? refs.FirstOrDefault(n => string.Equals(Tx.Name(n.SchemaObject), name, StringComparison.OrdinalIgnoreCase));
        return hit == null ? (name, null) : (Tx.Name(hit.SchemaObject), hit.Alias?.Value ?? Tx.Name(hit.SchemaObject));
    }

    string FromList(FromClause from, string table, string alias, Tx tx)
        => "FROM " + (alias == null ? Tx.Q(table) + ", " : "") + string.Join(", ", from.TableReferences.Select(r => tx.X(r)));

    void DoUpdate(UpdateSpecification u, Tx tx)
    {
        var (table, alias) = Target(TargetName(u.Target), u.FromClause);
        var all = Columns(table);
        var sets = u.SetClauses.OfType<AssignmentSetClause>().ToList();
        string sql;
        tx.PushScope(alias ?? table, u.FromClause);
        try
        {
            var vals = sets.Select(s =>
            {
                var col = s.Column.MultiPartIdentifier.Identifiers[^1].Value;
                var t = all.FirstOrDefault(x => string.Equals(x.Name, col, StringComparison.OrdinalIgnoreCase))?.Type;
                var v = tx.X(s.NewValue);
                if (s.AssignmentKind != AssignmentKind.Equals)
                    v = s.AssignmentKind == AssignmentKind.AddEquals ? $"t_add({tx.X(s.Column)}, {v})" : $"({tx.X(s.Column)} {s.AssignmentKind switch { AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => "%" }} {v})";
                return (col, val: Wrap(v, t));
            }).ToList();
            if (u.FromClause == null)
                sql = $"UPDATE {Tx.Q(table)} SET {string.Join(", ", vals.Select(v => Tx.Q(v.col) + " = " + v.val))} {tx.X(u.WhereClause)}";
            else
                sql = $"UPDATE {Tx.Q(table)} SET {string.Join(", ", vals.Select((v, i) => Tx.Q(v.col) + " = __s.__u" + i))} FROM (SELECT {Tx.Q(alias ?? table)}.rowid AS __rid"
                    + string.Concat(vals.Select((v, i) => $", {v.val} AS __u{i}")) + " " + FromList(u.FromClause, table, alias, tx) + " " + tx.X(u.WhereClause)
                    + $") AS __s WHERE {Tx.Q(table)}.rowid = __s.__rid";
            foreach (var s in sets.Where(s => s.Variable != null)) throw new SqlError(50000, "SET @v = column = ... is not supported by the stand-in");
        }
        finally { tx.PopScope(); }
        RowCount = ExecSql(sql);
        Done(RowCount);
    }

    void DoDelete(DeleteSpecification d, Tx tx)
    {
        var (table, alias) = Target(TargetName(d.Target), d.FromClause);
        string sql;
        tx.PushScope(alias ?? table, d.FromClause);
        try
        {
            sql = d.FromClause == null ? $"DELETE FROM {Tx.Q(table)} {tx.X(d.WhereClause)}"
                : $"DELETE FROM {Tx.Q(table)} WHERE rowid IN (SELECT {Tx.Q(alias ?? table)}.rowid {FromList(d.FromClause, table, alias, tx)} {tx.X(d.WhereClause)})";
        }
        finally { tx.PopScope(); }
        RowCount = ExecSql(sql);
        Done(RowCount);
    }

    // ---------------------------------------------------------------- DDL

    string ColDef(ColumnDefinition d, Tx tx, bool tableHasIdentity, bool alter)
    {
        var name = Tx.Q(d.ColumnIdentifier.Value);
        var typeText = d.DataType == null ? "" : tx.TypeText(d.DataType);
        // An identity column always becomes INTEGER PRIMARY KEY AUTOINCREMENT here, whatever its
        // declared type, and the identity increment is ignored. SQL Server keeps the declared type
        // and steps by the given increment.
        if (d.IdentityOptions != null && !alter) return name + " INTEGER PRIMARY KEY AUTOINCREMENT";
        var t = SqlType.Parse(typeText);
        var sb = new System.Text.StringBuilder(name + " " + typeText);
        bool notNull = d.Constraints.OfType<NullableConstraintDefinition>().Any(c => !c.Nullable);
        if (notNull) sb.Append(" NOT NULL");
        foreach (var u in d.Constraints.OfType<UniqueConstraintDefinition>()) if (!alter) sb.Append(u.IsPrimaryKey && !tableHasIdentity ? " PRIMARY KEY" : " UNIQUE");
        if (d.DefaultConstraint != null)
        {
            var e = d.DefaultConstraint.Expression;
            while (e is ParenthesisExpression p) e = p.Expression;
            if (alter && e is not Literal and not UnaryExpression) sb.Append(" DEFAULT " + Lit(Conv.ToStr(Conv.ToStore(Eval(e, tx), t)) ?? ""));
            else sb.Append(" DEFAULT (" + tx.X(e) + ")");
        }
        else if (alter && notNull) sb.Append(t?.IsNumeric == true ? " DEFAULT 0" : " DEFAULT ''");
        if (t != null && (t.IsString || t.Name == "uniqueidentifier")) sb.Append(" COLLATE CI");
        return sb.ToString();
    }

    /// <summary>CREATE TABLE; temp tables (#t) and table variables (@t) go into SQLite's temp schema.</summary>
    void CreateTable(string table, TableDefinition defs, Tx tx)
    {
        bool ident = defs.ColumnDefinitions.Any(d => d.IdentityOptions != null);
        var parts = defs.ColumnDefinitions.Select(d => ColDef(d, tx, ident, false)).ToList();
        foreach (var u in defs.TableConstraints.OfType<UniqueConstraintDefinition>())
        {
            var cols = u.Columns.Select(c => c.Column.MultiPartIdentifier.Identifiers[^1].Value).ToList();
            if (ident && cols.Count == 1 && defs.ColumnDefinitions.Any(d => d.IdentityOptions != null && string.Equals(d.ColumnIdentifier.Value, cols[0], StringComparison.OrdinalIgnoreCase))) continue;
            parts.Add((u.IsPrimaryKey && !ident ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", cols.Select(Tx.Q)) + ")");
        }
        bool temp = table.StartsWith("#") || table.StartsWith("@");
        ExecSql($"CREATE {(temp ? "TEMP " : "")}TABLE {Tx.Q(table)} ({string.Join(", ", parts)})");
        Invalidate();
        var seed = defs.ColumnDefinitions.FirstOrDefault(d => d.IdentityOptions?.IdentitySeed != null)?.IdentityOptions.IdentitySeed;
        if (seed != null && Conv.ToLong(Eval(seed, tx)) is long first && first != 1)
            ExecSql($"INSERT INTO {(temp ? "temp" : "main")}.sqlite_sequence (name, seq) VALUES ({Lit(table)}, {first - 1})");
    }

    void CreateView(ViewStatementBody v, Tx tx)
    {
        var cols = v.Columns.Count > 0 ? "(" + string.Join(", ", v.Columns.Select(c => Tx.Q(c.Value))) + ")" : "";
        ExecSql($"CREATE VIEW {Tx.Q(Tx.Name(v.SchemaObjectName))}{cols} AS {tx.TopQuery(v.SelectStatement.QueryExpression)}");
        Invalidate();
    }

    void DropObjects(IList<SchemaObjectName> objs, bool ifExists, string kind)
    {
        foreach (var o in objs)
        {
            var n = Tx.Name(o);
            if (!ifExists && ObjectId(n) == null) throw new SqlError(3701, $"Cannot drop the {kind.ToLowerInvariant()} '{n}', because it does not exist or you do not have permission.");
            ExecSql($"DROP {kind} IF EXISTS {Tx.Q(n)}");
        }
        Invalidate();
    }

    // ---------------------------------------------------------------- procedures, functions, EXEC

    void SaveProc(TSqlStatement st, Tx tx)
    {
        var name = st is ProcedureStatementBody p ? Tx.Name(p.ProcedureReference.Name) : Tx.Name(((FunctionStatementBody)st).Name);
        var kind = st is ProcedureStatementBody ? "P" : "FN";
        if (st is CreateProcedureStatement or CreateFunctionStatement && ObjectId(name) != null) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
        var text = tx.Text(st);
        if (st is AlterProcedureStatement or AlterFunctionStatement) text = "CREATE" + text.TrimStart()[5..];
        var save = Frames.Peek();
        Frames.Push(new() { ["@n"] = new Var { Value = name }, ["@k"] = new Var { Value = kind }, ["@b"] = new Var { Value = text } });
        try { ExecSql("INSERT OR REPLACE INTO main.__proc (name, kind, body) VALUES (@n, @k, @b)"); } finally { Frames.Pop(); }
        Invalidate();
        if (kind == "FN") { registered.Remove(name); UserFunction(name); }
    }

    (TSqlFragment body, Tx tx) LoadProc(string name)
    {
        if (Scalar($"SELECT body FROM main.__proc WHERE name = {Lit(name)}") is not string text) return (null, null);
        if (procCache.TryGetValue(text, out var c)) return c;
        var (f, err) = Parse(text);
        if (f == null) throw new SqlError(102, err);
        var st = ((TSqlScript)f).Batches.SelectMany(b => b.Statements).First();
        return procCache[text] = (st, new Tx(this, f));
    }

    public bool IsUserFunction(string name) => registered.Contains(name) || Scalar($"SELECT 1 FROM main.__proc WHERE name = {Lit(name)} AND kind = 'FN'") != null;

    /// <summary>Registers a T-SQL scalar function with SQLite (once per connection) and returns its SQLite name.</summary>
    public string UserFunction(string name)
    {
        if (registered.Add(name))
            Conn.CreateFunction<object>("u_" + name, a => CallFunction(name, a.Select(Conv.Null).ToArray()) ?? DBNull.Value);
        return "u_" + name;
    }

    public SqlType FunctionType(string name)
    {
        var (f, tx) = LoadProc(name);
        return f is FunctionStatementBody fb && fb.ReturnType is ScalarFunctionReturnType r ? SqlType.Parse(tx.TypeText(r.DataType)) : null;
    }

    object CallFunction(string name, object[] args)
    {
        var (f, tx) = LoadProc(name);
        if (f is not FunctionStatementBody fb) throw new SqlError(4121, $"Cannot find either column \"dbo\" or the user-defined function \"dbo.{name}\".");
        var frame = new Dictionary<string, Var>();
        for (int i = 0; i < fb.Parameters.Count; i++)
        {
            var t = SqlType.Parse(tx.TypeText(fb.Parameters[i].DataType));
            frame[fb.Parameters[i].VariableName.Value.ToLowerInvariant()] = new Var { Type = t, Value = Conv.ToStore(i < args.Length ? args[i] : null, t) };
        }
        var save = Out; long rc = RowCount; Out = new NullSink(); Frames.Push(frame); ReturnValue = null;
        try
        {
            Block(fb.StatementList.Statements, tx);
            var rt = fb.ReturnType is ScalarFunctionReturnType r ? SqlType.Parse(tx.TypeText(r.DataType)) : null;
            return Conv.ToStore(ReturnValue, rt);
        }
        finally { Frames.Pop(); Out = save; RowCount = rc; }
    }

    List<string> TempTables() => Query("SELECT name FROM temp.sqlite_master WHERE type = 'table' AND (name LIKE '#%' OR name LIKE '@%')").Rows.Select(r => (string)r[0]).ToList();

    /// <summary>Temp tables made inside EXEC or a procedure go when it returns, as in SQL Server.</summary>
    void DropTempsSince(List<string> before)
    {
        foreach (var t in TempTables().Except(before)) try { ExecSql("DROP TABLE temp." + Tx.Q(t)); } catch (SqlError) { }
        Invalidate();
    }

    Flow DoExecute(ExecuteSpecification spec, Tx tx)
    {
        switch (spec.ExecutableEntity)
        {
            case ExecutableStringList sl:
                {
                    var text = string.Concat(sl.Strings.Select(s => Conv.ToStr(Eval(s, tx))));
                    var (f, err) = Parse(text);
                    if (f == null) throw new SqlError(102, err, 15);
                    var before = TempTables(); Frames.Push(new());
                    try { RunScript(f, new Tx(this, f)); } finally { Frames.Pop(); DropTempsSince(before); }
                    return Flow.Next;
                }
            case ExecutableProcedureReference pr:
                {
                    var name = pr.ProcedureReference?.ProcedureReference?.Name is { } n ? Tx.Name(n) : Conv.ToStr(Eval(pr.ProcedureReference.ProcedureVariable, tx));
                    var args = pr.Parameters;
                    if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                    {
                        // The parameter definition string (the second argument) is ignored, so
                        // parameters get no type. OUTPUT parameters of sp_executesql are not
                        // copied back after the run. SQL Server types parameters from that
                        // definition and returns OUTPUT values.
                        var vars = args.Skip(2).Select(a => (a.Variable?.Name ?? "@p", (SqlType)null, Eval(a.ParameterValue, tx))).ToList();
                        PushFrame(vars);
                        try { var (f, err) = Parse(Conv.ToStr(Eval(args[0].ParameterValue, tx))); if (f == null) throw new SqlError(102, err, 15); RunScript(f, new Tx(this, f)); }
                        finally { PopFrame(); }
                        return Flow.Next;
                    }
                    var values = args.Select(a => (a.Variable?.Name, a.ParameterValue is DefaultLiteral ? null : Eval(a.ParameterValue, tx))).ToList();
                    var ret = CallProc(name, values, out var outs);
                    for (int i = 0; i < args.Count; i++)
                        if (args[i].IsOutput && args[i].ParameterValue is VariableReference vr && outs.TryGetValue(args[i].Variable?.Name?.ToLowerInvariant() ?? "#" + i, out var ov)) Assign(vr.Name, ov);
                    if (spec.Variable != null) Assign(spec.Variable.Name, ret);
                    return Flow.Next;
                }
        }
        throw new SqlError(50000, "EXEC form not supported by the stand-in");
    }

    /// <summary>Runs a stored procedure written in T-SQL; outs holds the final parameter values by name and by "#position".</summary>
    public object CallProc(string name, List<(string name, object value)> args, out Dictionary<string, object> outs)
    {
        var (f, tx) = LoadProc(name);
        if (f is not ProcedureStatementBody pb) throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
        var frame = new Dictionary<string, Var>();
        var ps = pb.Parameters;
        // A parameter with no default starts as null, and no error is raised when the caller
        // leaves it out. SQL Server raises error 201 for a required parameter that was not
        // supplied.
        foreach (var p in ps) frame[p.VariableName.Value.ToLowerInvariant()] = new Var { Type = SqlType.Parse(tx.TypeText(p.DataType)), Value = p.Value != null ? Eval(p.Value, tx) : null };
        for (int i = 0; i < args.Count; i++)
        {
            var key = args[i].name?.ToLowerInvariant() ?? (i < ps.Count ? ps[i].VariableName.Value.ToLowerInvariant() : null);
            if (key == null || !frame.TryGetValue(key, out var v)) throw new SqlError(8144, $"Procedure or function {name} has too many arguments specified.");
            v.Value = Conv.ToStore(args[i].value, v.Type);
        }
        bool wasIn = InProc; InProc = true; Frames.Push(frame); ReturnValue = 0L; var before = TempTables();
        try { Block(pb.StatementList?.Statements ?? new List<TSqlStatement>(), tx); }
        finally { Frames.Pop(); InProc = wasIn; DropTempsSince(before); }
        outs = new();
        for (int i = 0; i < ps.Count; i++) { var val = frame[ps[i].VariableName.Value.ToLowerInvariant()].Value; outs[ps[i].VariableName.Value.ToLowerInvariant()] = val; outs["#" + i] = val; }
        return ReturnValue ?? 0L;
    }
}

/// <summary>Collects the first result set of an EXEC for INSERT ... EXEC.</summary>
class Capture : ISink
{
    /// <summary>
    /// Only the first result set and the first error are kept. SQL Server's INSERT ... EXEC inserts
    /// the rows of every result set the procedure returns.
    /// </summary>
    public Result First; public SqlError Err;
    public void Result(Result r, bool browse) => First ??= r;
    public void Done(bool count, long rows, bool select = false) { }
    public void Error(SqlError e) => Err ??= e;
    public void Info(string msg) { }
}
