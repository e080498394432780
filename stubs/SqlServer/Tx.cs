// Stand-in for SQL Server: translates T-SQL statements (parsed by ScriptDom) into SQLite SQL and infers T-SQL result types.
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

/// <summary>One table reference in scope: its alias, its table (null for a derived table) and its column types.</summary>
record ScopeRef(string Alias, string Table, Dictionary<string, SqlType> Cols);

/// <summary>Translator for the statements of one parsed script. The SQL of a node is built from its tokens, with the nodes
/// that need translation (queries, table and column names, functions, '+', ...) replaced by their translation.</summary>
public class Tx
{
    readonly Session S;
    readonly IList<TSqlParserToken> T;
    readonly Dictionary<int, List<TSqlFragment>> Starts = new();
    readonly HashSet<TSqlFragment> Active = new();
    readonly List<List<ScopeRef>> Scopes = new();
    /// <summary>Output column name (lower case) → inferred type, for the outermost query last translated.</summary>
    public Dictionary<string, SqlType> Out = new();
    /// <summary>Variables assigned by the select list (SELECT @v = ...), in column order; null when none.</summary>
    public List<string> SetVars;
    /// <summary>Fragments replaced by fixed SQL (row values bound as parameters when SELECT @v = @v + col runs row by row).</summary>
    public Dictionary<TSqlFragment, string> Subst;
    int depth;

    static readonly HashSet<string> SqliteWords = new(StringComparer.OrdinalIgnoreCase) { "abort", "action", "after", "analyze", "attach", "autoincrement", "conflict", "deferred", "detach", "each", "exclusive", "fail", "glob", "ignore", "immediate", "indexed", "initially", "instead", "isnull", "notnull", "limit", "offset", "plan", "pragma", "query", "raise", "recursive", "regexp", "reindex", "release", "rename", "replace", "row", "rows", "savepoint", "temp", "temporary", "vacuum", "virtual", "without", "first", "last", "filter", "window", "range", "groups", "others", "ties", "exclude", "do", "nothing", "materialized", "returning", "generated", "always", "match", "key", "index", "order", "group", "values" };

    public Tx(Session s, TSqlFragment root)
    {
        S = s; T = root.ScriptTokenStream;
        root.Accept(new Collector(this));
    }

    class Collector : TSqlFragmentVisitor
    {
        readonly Tx X; public Collector(Tx x) { X = x; }
        public override void Visit(TSqlFragment f)
        {
            if (f.FirstTokenIndex < 0) return;
            if (f is QueryExpression or NamedTableReference or ColumnReferenceExpression or FunctionCall or LeftFunctionCall or RightFunctionCall or ConvertCall or CastCall
                or TryConvertCall or TryCastCall or BinaryExpression or BooleanComparisonExpression or GlobalVariableExpression or ParameterlessCall or IIfCall or QueryDerivedTable or BooleanTernaryExpression or ExistsPredicate or VariableTableReference)
            {
                if (!X.Starts.TryGetValue(f.FirstTokenIndex, out var l)) X.Starts[f.FirstTokenIndex] = l = new();
                l.Add(f);
            }
        }
    }

    public static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";
    public static string Name(SchemaObjectName n) => n.BaseIdentifier.Value;
    static bool Eq(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

    /// <summary>The translation of any fragment.</summary>
    public string X(TSqlFragment f)
    {
        if (f == null) return "";
        if (Subst != null && Subst.TryGetValue(f, out var fixedSql)) return fixedSql;
        if (!Active.Add(f)) return Copy(f);
        try
        {
            return f switch
            {
                QuerySpecification q => Query(q),
                BinaryQueryExpression b => Binary(b),
                QueryParenthesisExpression p => depth > 0 && p.OrderByClause == null ? "SELECT * FROM (" + X(p.QueryExpression) + ")" : X(p.QueryExpression),
                NamedTableReference n => Q(Name(n.SchemaObject)) + (n.Alias != null ? " AS " + Q(n.Alias.Value) : ""),
                VariableTableReference vt => Q(vt.Variable.Name.ToLowerInvariant()) + (vt.Alias != null ? " AS " + Q(vt.Alias.Value) : ""),
                QueryDerivedTable d => "(" + Sub(d.QueryExpression) + ")" + (d.Alias != null ? " AS " + Q(d.Alias.Value) : ""),
                ColumnReferenceExpression c => Column(c),
                FunctionCall fc => Function(fc),
                LeftFunctionCall l => $"t_left({X(l.Parameters[0])}, {X(l.Parameters[1])})",
                RightFunctionCall r => $"t_right({X(r.Parameters[0])}, {X(r.Parameters[1])})",
                // a decimal's scale goes along: convert(varchar, 50.00) is '50.00'
                ConvertCall cv => $"t_convert('{TypeText(cv.DataType)}', {X(cv.Parameter)}, {(cv.Style != null ? X(cv.Style) : "NULL")}, {(TypeOf(cv.Parameter) is { Name: "decimal" } dt ? dt.Scale : 0)})",
                TryConvertCall cv => $"t_convert('{TypeText(cv.DataType)}', {X(cv.Parameter)}{(cv.Style != null ? ", " + X(cv.Style) : "")})",
                CastCall cc => $"t_convert('{TypeText(cc.DataType)}', {X(cc.Parameter)})",
                TryCastCall cc => $"t_convert('{TypeText(cc.DataType)}', {X(cc.Parameter)})",
                BinaryExpression be => BinaryExpr(be),
                BooleanComparisonExpression bc => Compare(bc),
                BooleanTernaryExpression bt => Between(bt),
                GlobalVariableExpression g => $"t_gv('{g.Name.ToLowerInvariant()}')",
                ParameterlessCall pc => pc.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "t_getdate()" : "'dbo'",
                ExistsPredicate ep => "EXISTS (" + Sub(ep.Subquery.QueryExpression) + ")",
                IIfCall ii => $"(CASE WHEN {X(ii.Predicate)} THEN {X(ii.ThenExpression)} ELSE {X(ii.ElseExpression)} END)",
                _ => Copy(f)
            };
        }
        finally { Active.Remove(f); }
    }

    /// <summary>The tokens of a fragment, with overridden descendants replaced by their translation.</summary>
    string Copy(TSqlFragment f)
    {
        var sb = new StringBuilder();
        for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++)
        {
            TSqlFragment best = null;
            if (Starts.TryGetValue(i, out var l))
                foreach (var c in l)
                    if (c != f && !Active.Contains(c) && c.LastTokenIndex <= f.LastTokenIndex && (best == null || c.LastTokenIndex > best.LastTokenIndex)) best = c;
            if (best != null) { sb.Append(X(best)); i = best.LastTokenIndex; continue; }
            sb.Append(Token(T[i]));
        }
        return sb.ToString();
    }

    string Token(TSqlParserToken t) => t.TokenType switch
    {
        TSqlTokenType.WhiteSpace or TSqlTokenType.SingleLineComment or TSqlTokenType.MultilineComment => " ",
        TSqlTokenType.QuotedIdentifier => Q(t.Text.Substring(1, t.Text.Length - 2).Replace("]]", "]")),
        TSqlTokenType.Identifier => t.Text.StartsWith("#") || SqliteWords.Contains(t.Text) ? Q(t.Text) : t.Text,
        TSqlTokenType.Variable => t.Text.ToLowerInvariant(),
        TSqlTokenType.UnicodeStringLiteral => t.Text.Substring(1),
        TSqlTokenType.Exists => "", // ScriptDom leaves EXISTS outside ExistsPredicate, which writes its own
        _ => t.Text
    };

    /// <summary>A data type as written, e.g. "varchar(50)".</summary>
    public string TypeText(DataTypeReference d)
    {
        var sb = new StringBuilder();
        for (int i = d.FirstTokenIndex; i <= d.LastTokenIndex; i++)
            if (T[i].TokenType is not (TSqlTokenType.WhiteSpace or TSqlTokenType.SingleLineComment or TSqlTokenType.MultilineComment)) sb.Append(T[i].Text);
        return sb.ToString().Replace("[", "").Replace("]", "").ToLowerInvariant();
    }

    /// <summary>The original text of a fragment.</summary>
    public string Text(TSqlFragment f)
    {
        var sb = new StringBuilder();
        for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++) sb.Append(T[i].Text);
        return sb.ToString();
    }

    // ---------------------------------------------------------------- queries

    /// <summary>Translates the query of a statement; Out and SetVars describe its select list.</summary>
    public string TopQuery(QueryExpression q)
    {
        Out = new(); SetVars = null; depth = 0;
        while (q is QueryParenthesisExpression p && p.OrderByClause == null) q = p.QueryExpression;
        return X(q);
    }

    string Sub(QueryExpression q) { depth++; try { return X(q); } finally { depth--; } }

    string Binary(BinaryQueryExpression b)
    {
        var op = b.BinaryQueryExpressionType switch { BinaryQueryExpressionType.Union => "UNION", BinaryQueryExpressionType.Except => "EXCEPT", _ => "INTERSECT" } + (b.All ? " ALL" : "");
        string a = Part(b.FirstQueryExpression), c;
        int d = depth; depth = Math.Max(depth, 1); var save = Out; Out = new();
        try { c = Part(b.SecondQueryExpression); } finally { depth = d; Out = save; }
        return a + " " + op + " " + c + Order(b.OrderByClause) + Limit(null, b);
        string Part(QueryExpression q) => q is QuerySpecification qs && qs.OrderByClause == null && qs.TopRowFilter == null || q is BinaryQueryExpression ? X(q)
            : "SELECT * FROM (" + X(q is QueryParenthesisExpression pp ? pp.QueryExpression : q) + ")";
    }

    string Order(OrderByClause o) => o == null ? "" : " " + X(o);
    string Limit(TopRowFilter t, QueryExpression q) => (t != null && !t.Percent ? " LIMIT " + X(t.Expression) : "") + (q.OffsetClause != null ? (t == null ? " LIMIT -1" : "") + " OFFSET " + X(q.OffsetClause.OffsetExpression) : "");

    /// <summary>The query with another select list (already translated).</summary>
    public string QueryWith(QuerySpecification q, string selectList)
    {
        Scopes.Add(FromRefs(q.FromClause)); depth++;
        try
        {
            return "SELECT " + selectList + (q.FromClause != null ? " " + X(q.FromClause) : "") + (q.WhereClause != null ? " " + X(q.WhereClause) : "")
                + (q.GroupByClause != null ? " " + X(q.GroupByClause) : "") + (q.HavingClause != null ? " " + X(q.HavingClause) : "") + Order(q.OrderByClause) + Limit(q.TopRowFilter, q);
        }
        finally { Scopes.RemoveAt(Scopes.Count - 1); depth--; }
    }

    string Query(QuerySpecification q)
    {
        bool top = depth == 0; depth++;
        Scopes.Add(FromRefs(q.FromClause));
        try
        {
            var sb = new StringBuilder("SELECT ");
            if (q.UniqueRowFilter == UniqueRowFilter.Distinct) sb.Append("DISTINCT ");
            for (int i = 0; i < q.SelectElements.Count; i++)
            {
                if (i > 0) sb.Append(", ");
                switch (q.SelectElements[i])
                {
                    case SelectStarExpression st:
                        sb.Append(st.Qualifier == null ? "*" : Q(st.Qualifier.Identifiers[^1].Value) + ".*");
                        break;
                    case SelectScalarExpression e:
                        {
                            string name = e.ColumnName?.Value ?? (e.Expression is ColumnReferenceExpression c && c.ColumnType == ColumnType.Regular ? c.MultiPartIdentifier.Identifiers[^1].Value : "__nc" + i);
                            sb.Append(X(e.Expression)).Append(" AS ").Append(Q(name));
                            if (top) Out.TryAdd(name.ToLowerInvariant(), TypeOf(e.Expression));
                            break;
                        }
                    case SelectSetVariable v:
                        sb.Append(X(v.Expression)).Append(" AS ").Append(Q("__v" + i));
                        if (top) (SetVars ??= new()).Add(v.Variable.Name.ToLowerInvariant() + (v.AssignmentKind == AssignmentKind.AddEquals ? "+" : ""));
                        break;
                }
            }
            var outer = OuterJoins(q);
            if (outer != null) sb.Append(' ').Append(outer);
            else if (q.FromClause != null) sb.Append(' ').Append(X(q.FromClause));
            if (q.WhereClause != null) sb.Append(' ').Append(X(q.WhereClause));
            if (outer != null) foreach (var k in Subst.Where(kv => kv.Value == "1").Select(kv => kv.Key).ToList()) Subst.Remove(k);
            if (q.GroupByClause != null) sb.Append(' ').Append(X(q.GroupByClause));
            if (q.HavingClause != null) sb.Append(' ').Append(X(q.HavingClause));
            sb.Append(Order(q.OrderByClause)).Append(Limit(q.TopRowFilter, q));
            return sb.ToString();
        }
        finally { Scopes.RemoveAt(Scopes.Count - 1); depth--; }
    }

    /// <summary>The old outer joins (a.x *= b.y in WHERE, comma joins in FROM) as LEFT JOINs; null when the query has none.
    /// The *= conditions are replaced by 1 in WHERE through Subst.</summary>
    string OuterJoins(QuerySpecification q)
    {
        var conds = new List<BooleanComparisonExpression>();
        void Walk(BooleanExpression b)
        {
            if (b is BooleanBinaryExpression { BinaryExpressionType: BooleanBinaryExpressionType.And } a) { Walk(a.FirstExpression); Walk(a.SecondExpression); }
            else if (b is BooleanParenthesisExpression p) Walk(p.Expression);
            else if (b is BooleanComparisonExpression { ComparisonType: BooleanComparisonType.LeftOuterJoin or BooleanComparisonType.RightOuterJoin } c) conds.Add(c);
        }
        if (q.FromClause == null || q.WhereClause?.SearchCondition == null) return null;
        Walk(q.WhereClause.SearchCondition);
        if (conds.Count == 0) return null;
        var refs = q.FromClause.TableReferences.ToList();
        var joins = new List<string>();
        Subst ??= new();
        foreach (var c in conds)
        {
            var side = (c.ComparisonType == BooleanComparisonType.LeftOuterJoin ? c.SecondExpression : c.FirstExpression) as ColumnReferenceExpression;
            var alias = side?.MultiPartIdentifier.Identifiers.Count > 1 ? side.MultiPartIdentifier.Identifiers[^2].Value : null;
            var r = refs.OfType<NamedTableReference>().FirstOrDefault(n => Eq(n.Alias?.Value ?? Name(n.SchemaObject), alias));
            if (r == null) continue;
            refs.Remove(r);
            joins.Add($" LEFT JOIN {X(r)} ON {X(c.FirstExpression)} = {X(c.SecondExpression)}");
            Subst[c] = "1";
        }
        return "FROM " + string.Join(", ", refs.Select(r => X(r))) + string.Concat(joins);
    }

    // ---------------------------------------------------------------- scopes and types

    List<ScopeRef> FromRefs(FromClause f)
    {
        var l = new List<ScopeRef>();
        if (f != null) foreach (var r in f.TableReferences) AddRefs(r, l);
        return l;
    }

    void AddRefs(TableReference r, List<ScopeRef> l)
    {
        switch (r)
        {
            case NamedTableReference n: l.Add(new(n.Alias?.Value ?? Name(n.SchemaObject), Name(n.SchemaObject), S.ColumnTypes(Name(n.SchemaObject)))); break;
            case QueryDerivedTable d: l.Add(new(d.Alias?.Value, null, QueryTypes(d.QueryExpression))); break;
            case VariableTableReference v: l.Add(new(v.Alias?.Value ?? v.Variable.Name, v.Variable.Name, S.ColumnTypes(v.Variable.Name.ToLowerInvariant()))); break;
            case JoinTableReference j: AddRefs(j.FirstTableReference, l); AddRefs(j.SecondTableReference, l); break;
            case JoinParenthesisTableReference p: AddRefs(p.Join, l); break;
        }
    }

    /// <summary>Pushes the scope of an UPDATE/DELETE/INSERT target (and FROM clause) for type inference.</summary>
    public void PushScope(string table, FromClause from)
    {
        var l = FromRefs(from);
        if (table != null && !l.Any(r => Eq(r.Alias, table))) l.Add(new(table, table, S.ColumnTypes(table)));
        Scopes.Add(l);
    }
    public void PopScope() => Scopes.RemoveAt(Scopes.Count - 1);

    Dictionary<string, SqlType> QueryTypes(QueryExpression q)
    {
        while (q is QueryParenthesisExpression p) q = p.QueryExpression;
        if (q is BinaryQueryExpression b) return QueryTypes(b.FirstQueryExpression);
        var r = new Dictionary<string, SqlType>(StringComparer.OrdinalIgnoreCase);
        if (q is not QuerySpecification qs) return r;
        Scopes.Add(FromRefs(qs.FromClause));
        try
        {
            for (int i = 0; i < qs.SelectElements.Count; i++)
                switch (qs.SelectElements[i])
                {
                    case SelectStarExpression st:
                        foreach (var sr in Scopes[^1].Where(x => st.Qualifier == null || Eq(x.Alias, st.Qualifier.Identifiers[^1].Value)))
                            foreach (var kv in sr.Cols) r.TryAdd(kv.Key, kv.Value);
                        break;
                    case SelectScalarExpression e:
                        var name = e.ColumnName?.Value ?? (e.Expression as ColumnReferenceExpression)?.MultiPartIdentifier?.Identifiers[^1].Value;
                        if (name != null) r.TryAdd(name, TypeOf(e.Expression));
                        break;
                }
        }
        finally { Scopes.RemoveAt(Scopes.Count - 1); }
        return r;
    }

    SqlType ColType(ColumnReferenceExpression c)
    {
        var ids = c.MultiPartIdentifier?.Identifiers; if (ids == null) return null;
        string col = ids[^1].Value, qual = ids.Count > 1 ? ids[^2].Value : null;
        for (int i = Scopes.Count - 1; i >= 0; i--)
            foreach (var r in Scopes[i])
                if ((qual == null || Eq(r.Alias, qual) || Eq(r.Table, qual)) && r.Cols.TryGetValue(col, out var t)) return t;
        return null;
    }

    /// <summary>The static T-SQL type of an expression, or null when unknown.</summary>
    public SqlType TypeOf(ScalarExpression e)
    {
        switch (e)
        {
            case IntegerLiteral i: return long.TryParse(i.Value, out var iv) && iv is >= int.MinValue and <= int.MaxValue ? SqlType.Int : new("decimal", 0, 19, 0);
            case NumericLiteral n: { var v = n.Value.TrimStart('-', '+'); int dot = v.IndexOf('.'); int s = dot < 0 ? 0 : v.Length - dot - 1; return new("decimal", 0, Math.Max(v.Replace(".", "").Length, s + 1), s); }
            case RealLiteral: return SqlType.Float;
            case MoneyLiteral: return new("decimal", 0, 19, 4);
            case StringLiteral s: return new("nvarchar", Math.Max(1, s.Value.Length));
            case NullLiteral: return null;
            case ColumnReferenceExpression c: return ColType(c);
            case VariableReference v: return S.VarType(v.Name);
            case GlobalVariableExpression: return SqlType.Int;
            case ParenthesisExpression p: return TypeOf(p.Expression);
            case UnaryExpression u: return TypeOf(u.Expression);
            case ScalarSubquery sq: return QueryTypes(sq.QueryExpression).Values.FirstOrDefault();
            case ConvertCall cv: return SqlType.Parse(TypeText(cv.DataType));
            case CastCall cc: return SqlType.Parse(TypeText(cc.DataType));
            case TryConvertCall tc: return SqlType.Parse(TypeText(tc.DataType));
            case LeftFunctionCall or RightFunctionCall: return SqlType.NVarChar;
            case ParameterlessCall pc: return pc.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? SqlType.DateTime : SqlType.NVarChar;
            case SearchedCaseExpression sc: return sc.WhenClauses.Select(w => TypeOf(w.ThenExpression)).Append(TypeOf(sc.ElseExpression)).FirstOrDefault(t => t != null);
            case SimpleCaseExpression sc: return sc.WhenClauses.Select(w => TypeOf(w.ThenExpression)).Append(TypeOf(sc.ElseExpression)).FirstOrDefault(t => t != null);
            case CoalesceExpression ce: return ce.Expressions.Select(TypeOf).FirstOrDefault(t => t != null);
            case NullIfExpression ni: return TypeOf(ni.FirstExpression);
            case IIfCall ii: return TypeOf(ii.ThenExpression) ?? TypeOf(ii.ElseExpression);
            case BinaryExpression b:
                {
                    SqlType a = TypeOf(b.FirstExpression), c = TypeOf(b.SecondExpression);
                    if (b.BinaryExpressionType == BinaryExpressionType.Add && (a?.Name == "datetime" || c?.Name == "datetime")) return SqlType.DateTime;
                    if (b.BinaryExpressionType == BinaryExpressionType.Add && a?.IsString == true && c?.IsString == true) return new("nvarchar", a.Len < 0 || c.Len < 0 ? -1 : Math.Min(8000, a.Len + c.Len));
                    if (a?.IsString == true && c == null || c?.IsString == true && a == null) return b.BinaryExpressionType == BinaryExpressionType.Add ? SqlType.NVarChar : null;
                    return a != null && c != null ? SqlType.Wider(a.IsString ? SqlType.Int : a, c.IsString ? SqlType.Int : c) : null;
                }
            case FunctionCall f:
                {
                    var name = f.FunctionName.Value.ToLowerInvariant();
                    SqlType A(int i) => f.Parameters.Count > i ? TypeOf(f.Parameters[i]) : null;
                    if (f.CallTarget != null) return S.FunctionType(name);
                    switch (name)
                    {
                        case "getdate": case "getutcdate": case "sysdatetime": case "dateadd": return SqlType.DateTime;
                        case "count": case "len": case "charindex": case "patindex": case "datediff": case "datepart": case "year": case "month": case "day": case "isnumeric":
                        case "object_id": case "objectproperty": case "col_length": case "ascii": case "unicode": case "datalength": case "sign": return SqlType.Int;
                        case "count_big": return SqlType.BigInt;
                        case "sum": { var t = A(0); return t?.Name == "decimal" ? new("decimal", 0, 38, t.Scale) : t is { Name: "bit" or "tinyint" or "smallint" } ? SqlType.Int : t; }
                        case "avg": { var t = A(0); return t?.Name == "decimal" ? new("decimal", 0, 38, Math.Max(6, t.Scale)) : t; }
                        case "max": case "min": case "abs": case "round": case "floor": case "ceiling": return A(0);
                        case "isnull": case "coalesce": return A(0) ?? A(1);
                        case "power": case "sqrt": case "rand": case "log": case "exp": return SqlType.Float;
                        case "newid": return SqlType.Guid;
                        case "substring": case "replace": case "ltrim": case "rtrim": case "upper": case "lower": case "reverse": case "stuff": return A(0) is { IsString: true } t0 ? t0 : SqlType.NVarChar;
                        case "str": case "space": case "replicate": case "char": case "nchar": case "datename": case "db_name": case "user_name": case "suser_sname": case "host_name": return SqlType.NVarChar;
                        case "scope_identity": case "ident_current": return new("decimal", 0, 38, 0);
                    }
                    return null;
                }
        }
        return null;
    }

    // ---------------------------------------------------------------- expressions

    string Column(ColumnReferenceExpression c)
    {
        var ids = c.MultiPartIdentifier?.Identifiers;
        if (c.ColumnType == ColumnType.Wildcard) return ids == null || ids.Count == 0 ? "*" : Q(ids[^1].Value) + ".*";
        if (ids == null) return Copy(c);
        return ids.Count >= 2 ? Q(ids[^2].Value) + "." + Q(ids[^1].Value) : Q(ids[0].Value);
    }

    static readonly Dictionary<string, string> Renamed = new()
    {
        ["isnull"] = "ifnull", ["getdate"] = "t_getdate", ["getutcdate"] = "t_getdate", ["sysdatetime"] = "t_getdate", ["len"] = "t_len", ["datalength"] = "t_datalength",
        ["substring"] = "t_substring", ["charindex"] = "t_charindex", ["patindex"] = "t_patindex", ["replace"] = "t_replace", ["str"] = "t_str", ["space"] = "t_space",
        ["replicate"] = "t_replicate", ["char"] = "t_char", ["nchar"] = "t_char", ["ascii"] = "t_ascii", ["unicode"] = "t_ascii", ["stuff"] = "t_stuff", ["reverse"] = "t_reverse",
        ["isnumeric"] = "t_isnumeric", ["newid"] = "t_newid", ["round"] = "t_round", ["floor"] = "t_floor", ["ceiling"] = "t_ceiling", ["power"] = "t_power",
        ["object_id"] = "t_object_id", ["objectproperty"] = "t_objectproperty", ["col_length"] = "t_col_length", ["count_big"] = "count", ["left"] = "t_left", ["right"] = "t_right"
    };

    static readonly HashSet<string> Builtin = new() { "sum", "count", "max", "min", "avg", "abs", "upper", "lower", "ltrim", "rtrim", "coalesce", "nullif", "sqrt", "sign", "exp", "log" };

    string Function(FunctionCall f)
    {
        var name = f.FunctionName.Value.ToLowerInvariant();
        var args = f.Parameters.Select(p => X(p)).ToList();
        string Unit() => "'" + Funcs.Unit(Text(f.Parameters[0]).Trim().Trim('\'')) + "'";
        if (f.CallTarget != null) return S.UserFunction(name) + "(" + string.Join(", ", args) + ")";
        switch (name)
        {
            case "year": case "month": case "day": return $"t_datepart('{name}', {args[0]})";
            case "datepart": return $"t_datepart({Unit()}, {args[1]})";
            case "datename": return $"t_datename({Unit()}, {args[1]})";
            case "datediff": return $"t_datediff({Unit()}, {args[1]}, {args[2]})";
            case "dateadd": return $"t_dateadd({Unit()}, {args[1]}, {args[2]})";
            case "scope_identity": case "ident_current": return "t_gv('@@identity')";
            case "db_name": return "'master'";
            case "user_name": case "suser_sname": case "current_user": case "host_name": case "app_name": return "'dbo'";
            case "count" when args.Count == 0 || f.Parameters[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard }: return "count(*)";
        }
        if (!Renamed.ContainsKey(name) && !Builtin.Contains(name) && S.IsUserFunction(name)) return S.UserFunction(name) + "(" + string.Join(", ", args) + ")";
        return (Renamed.TryGetValue(name, out var n) ? n : name) + "(" + (f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "") + string.Join(", ", args) + ")";
    }

    static string Op(BinaryExpressionType t) => t switch
    {
        BinaryExpressionType.Add => "+", BinaryExpressionType.Subtract => "-", BinaryExpressionType.Multiply => "*", BinaryExpressionType.Divide => "/",
        BinaryExpressionType.Modulo => "%", BinaryExpressionType.BitwiseAnd => "&", BinaryExpressionType.BitwiseOr => "|", _ => "^"
    };

    string BinaryExpr(BinaryExpression b)
    {
        string a = X(b.FirstExpression), c = X(b.SecondExpression);
        if (b.BinaryExpressionType == BinaryExpressionType.BitwiseXor) return $"(({a}) | ({c})) - (({a}) & ({c}))";
        SqlType ta = TypeOf(b.FirstExpression), tc = TypeOf(b.SecondExpression);
        if (b.BinaryExpressionType == BinaryExpressionType.Subtract && ta?.Name == "datetime" && tc?.Name != "datetime") return $"t_dateadd('day', -({c}), {a})";
        // integer division only between integers: decimals that hold whole numbers are stored as SQLite integers
        if (b.BinaryExpressionType == BinaryExpressionType.Divide && !(IsInt(ta) && IsInt(tc))) return $"(CAST({a} AS REAL) / {c})";
        if (b.BinaryExpressionType != BinaryExpressionType.Add) return $"({a} {Op(b.BinaryExpressionType)} {c})";
        if (ta?.IsString == true && tc?.IsString == true) return $"({a} || {c})";
        if (ta?.IsNumeric == true && tc?.IsNumeric == true) return $"({a} + {c})";
        if (ta?.IsString == true && tc?.IsNumeric == true || tc?.IsString == true && ta?.IsNumeric == true) return $"(t_convert('float', {a}) + t_convert('float', {c}))";
        return $"t_add({a}, {c})";
    }

    static bool IsInt(SqlType t) => t?.Name is "int" or "bigint" or "smallint" or "tinyint" or "bit";

    /// <summary>A string literal compared with a datetime is rewritten in the stored form.</summary>
    string DateSide(ScalarExpression e, ScalarExpression other)
        => e is StringLiteral s && TypeOf(other)?.Name == "datetime" && Conv.TryDate(s.Value, out var d) ? "'" + Conv.DtText(d) + "'" : X(e);

    string Compare(BooleanComparisonExpression c)
    {
        var op = c.ComparisonType switch
        {
            BooleanComparisonType.Equals or BooleanComparisonType.LeftOuterJoin or BooleanComparisonType.RightOuterJoin => "=", BooleanComparisonType.GreaterThan => ">",
            BooleanComparisonType.LessThan => "<", BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => ">=",
            BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => "<=", _ => "<>"
        };
        return $"({DateSide(c.FirstExpression, c.SecondExpression)} {op} {DateSide(c.SecondExpression, c.FirstExpression)})";
    }

    string Between(BooleanTernaryExpression b)
        => $"({X(b.FirstExpression)} {(b.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? "NOT " : "")}BETWEEN {DateSide(b.SecondExpression, b.FirstExpression)} AND {DateSide(b.ThirdExpression, b.FirstExpression)})";
}
