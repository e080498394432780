// Stand-in for SQL Server: T-SQL data types, value conversions and the scalar functions registered in SQLite.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

/// <summary>A T-SQL type as the stand-in reports it (Name is normalised: int, bigint, smallint, tinyint, bit, float, real,
/// decimal, datetime, nvarchar, varbinary, uniqueidentifier).</summary>
public sealed record SqlType(string Name, int Len = 0, int Prec = 0, int Scale = 0)
{
    public static readonly SqlType Int = new("int"), BigInt = new("bigint"), Float = new("float"), DateTime = new("datetime"),
        NVarChar = new("nvarchar", 4000), Text = new("nvarchar", -1), Binary = new("varbinary", -1), Guid = new("uniqueidentifier"), Bit = new("bit");

    public bool IsString => Name == "nvarchar";
    public bool IsNumeric => Name is "int" or "bigint" or "smallint" or "tinyint" or "bit" or "float" or "real" or "decimal";

    /// <summary>Parses a declared type such as "varchar(50)", "[int]", "decimal(28,14)", "INTEGER", "text".</summary>
    public static SqlType Parse(string decl)
    {
        if (string.IsNullOrWhiteSpace(decl)) return null;
        var m = Regex.Match(decl.ToLowerInvariant().Replace("[", "").Replace("]", ""), @"^\s*([a-z0-9_ ]+?)\s*(?:\(\s*(max|-?\d+)\s*(?:,\s*(\d+))?\s*\))?\s*$");
        if (!m.Success) return null;
        string n = m.Groups[1].Value.Trim();
        int a = m.Groups[2].Value == "max" ? -1 : m.Groups[2].Success ? int.Parse(m.Groups[2].Value) : 0;
        int b = m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0;
        switch (n)
        {
            case "int": case "integer": case "int identity": return Int;
            case "bigint": return BigInt;
            case "smallint": return new("smallint");
            case "tinyint": return new("tinyint");
            case "bit": case "boolean": return Bit;
            // T-SQL real is a 4-byte floating type, but here it becomes the 8-byte float, so it
            // keeps more precision than SQL Server would.
            case "float": case "double": case "double precision": case "real": return Float;
            case "decimal": case "numeric": case "dec": return new("decimal", 0, a == 0 ? 18 : Math.Min(a, 38), b);
            case "money": return new("decimal", 0, 19, 4);
            case "smallmoney": return new("decimal", 0, 10, 4);
            // SQL Server keeps date, time, datetime2 and smalldatetime as separate types with
            // their own ranges and precision. Here every one of them becomes datetime.
            case "datetime": case "smalldatetime": case "date": case "datetime2": case "time": return DateTime;
            case "char": case "varchar": case "nchar": case "nvarchar": case "sysname": case "character varying":
                // A length that is left out always becomes 30 here (128 for sysname). SQL Server
                // uses 30 only in CAST and CONVERT and 1 in declarations. Fixed-length char and
                // nchar also become nvarchar, so values are not padded with blanks.
                return a < 0 || a > 4000 ? Text : new("nvarchar", a == 0 ? (n == "sysname" ? 128 : 30) : a);
            case "text": case "ntext": case "xml": case "clob": return Text;
            case "binary": case "varbinary": case "image": case "timestamp": case "rowversion":
                return n is "image" || a < 0 || a > 8000 ? Binary : new("varbinary", a == 0 ? 1 : a);
            case "uniqueidentifier": return Guid;
            default: return null;
        }
    }

    /// <summary>Result type of arithmetic on two numeric types (T-SQL precedence).</summary>
    public static SqlType Wider(SqlType a, SqlType b)
    {
        if (a == null) return b; if (b == null) return a;
        int R(SqlType t) => t.Name switch { "float" => 6, "real" => 5, "decimal" => 4, "bigint" => 3, "int" => 2, "smallint" => 1, _ => 0 };
        // SQL Server works out the precision and scale of decimal arithmetic from both operands
        // and the operator. This stub always gives precision 38 and the larger of the two scales.
        if (a.Name == "decimal" && b.Name == "decimal") return new("decimal", 0, 38, Math.Max(a.Scale, b.Scale));
        return R(a) >= R(b) ? (a.Name is "bit" or "tinyint" or "smallint" ? Int : a) : (b.Name is "bit" or "tinyint" or "smallint" ? Int : b);
    }
}

/// <summary>Value conversions between SQLite storage (long, double, string, byte[]) and T-SQL semantics.</summary>
public static class Conv
{
    public const string DtFmt = "yyyy-MM-dd HH:mm:ss.fff";
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly string[] DtFormats = { DtFmt, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyyMMdd", "yyyy-M-d H:m:s.fff", "yyyy-M-d H:m:s", "yyyy-M-d H:m", "yyyy-M-d",
        "yyyy/M/d H:m:s", "yyyy/M/d H:m", "yyyy/M/d", "yyyy.M.d", "M/d/yyyy H:m:s", "M/d/yyyy h:m:s tt", "M/d/yyyy", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd HH:mm:ss", "HH:mm:ss", "H:m" };

    public static object Null(object v) => v is DBNull ? null : v;

    public static bool TryDate(object v, out DateTime d)
    {
        d = default; v = Null(v);
        switch (v)
        {
            case DateTime x: d = x; return true;
            case long l: d = new DateTime(1900, 1, 1).AddDays(l); return true;
            case double f: d = new DateTime(1900, 1, 1).AddDays(f); return true;
            case string s:
                s = s.Trim();
                if (s == "") { d = new DateTime(1900, 1, 1); return true; } // '' converts to 1900-01-01 in T-SQL
                if (DateTime.TryParseExact(s, DtFormats, Inv, DateTimeStyles.AllowWhiteSpaces, out d)) { if (s.Length <= 8 && s.Contains(':')) d = new DateTime(1900, 1, 1) + d.TimeOfDay; return true; }
                if (DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, out d)) return true;
                return DateTime.TryParse(s, CultureInfo.GetCultureInfo("zh-CN"), DateTimeStyles.AllowWhiteSpaces, out d);
        }
        return false;
    }

    public static DateTime ToDate(object v) => TryDate(v, out var d) ? d : throw new SqlError(241, $"Conversion failed when converting date and/or time from character string.");
    /// <summary>The stored form of a datetime, at SQL Server's precision (1/300 s), so values survive a round trip.</summary>
    public static string DtText(DateTime d) => d.Date.AddTicks((long)Math.Round(Math.Round(d.TimeOfDay.Ticks * 300.0 / 1e7) * 1e7 / 300)).ToString(DtFmt, Inv);

    public static double? ToDouble(object v)
    {
        switch (Null(v))
        {
            case null: return null;
            case long l: return l;
            case double d: return d;
            case bool b: return b ? 1 : 0;
            case decimal m: return (double)m;
            case string s:
                s = s.Trim(); if (s == "") return 0;
                if (double.TryParse(s, NumberStyles.Float, Inv, out var r)) return r;
                throw new SqlError(245, $"Conversion failed when converting the varchar value '{s}' to data type int.");
            case byte[] b: return b.Length == 0 ? 0 : BitConverter.ToInt32(b.Concat(new byte[4]).Take(4).Reverse().ToArray());
            default: return Convert.ToDouble(v, Inv);
        }
    }

    public static long? ToLong(object v) => Null(v) switch { null => null, long l => l, string s when long.TryParse(s.Trim(), out var r) => r, var o => (long?)Math.Truncate(ToDouble(o).Value) };

    public static string ToStr(object v) => Null(v) switch
    {
        null => null,
        string s => s,
        long l => l.ToString(Inv),
        double d => d == Math.Floor(d) && Math.Abs(d) < 1e15 ? d.ToString("0", Inv) : d.ToString("0.###############", Inv),
        byte[] b => Encoding.UTF8.GetString(b),
        DateTime t => DtText(t),
        var o => Convert.ToString(o, Inv)
    };

    public static bool IsNumericText(object v) => Null(v) switch
    {
        null => false, long or double => true,
        string s => double.TryParse(s.Trim(), NumberStyles.Float | NumberStyles.AllowThousands, Inv, out _) && s.Trim() != "",
        _ => false
    };

    /// <summary>Converts a value to the SQLite storage form for a T-SQL type (variables, CONVERT, inserted values).</summary>
    public static object ToStore(object v, SqlType t)
    {
        v = Null(v);
        if (v == null || t == null) return v is bool b0 ? (b0 ? 1L : 0L) : v is DateTime dt0 ? DtText(dt0) : v is Guid g0 ? g0.ToString().ToUpperInvariant() : v is decimal m0 ? (double)m0 : v is int i0 ? (long)i0 : v;
        switch (t.Name)
        {
            case "int": case "bigint": case "smallint": case "tinyint":
                if (v is string s1 && s1.Trim() != "" && !IsNumericText(s1) && TryDate(s1, out _)) throw new SqlError(245, $"Conversion failed when converting the varchar value '{s1}' to data type {t.Name}.");
                if (v is DateTime d1) return (long)(d1 - new DateTime(1900, 1, 1)).TotalDays;
                return ToLong(v);
            case "bit": return ToDouble(v) != 0 ? 1L : 0L;
            case "float": case "real": return ToDouble(v);
            // Decimals are rounded and stored as double, so only about 15 to 17 significant digits
            // survive. SQL Server decimal keeps up to 38 exact digits.
            case "decimal": return Math.Round(ToDouble(v).Value, t.Scale, MidpointRounding.AwayFromZero);
            case "datetime": return DtText(ToDate(v));
            case "uniqueidentifier": return v is byte[] gb && gb.Length == 16 ? new Guid(gb).ToString().ToUpperInvariant() : ToStr(v).ToUpperInvariant();
            case "varbinary": return v is byte[] ? v : v is string s2 ? Encoding.UTF8.GetBytes(s2) : BitConverter.GetBytes(ToLong(v).Value).Reverse().ToArray();
            default:
                var s = v is DateTime d2 ? DtText(d2) : v is Guid g ? g.ToString().ToUpperInvariant() : ToStr(v);
                // A string longer than the declared length is cut without error. SQL Server does
                // the same for variables and CONVERT, but with its default ANSI_WARNINGS setting
                // it fails an INSERT of a value that is too long.
                return t.Len > 0 && s.Length > t.Len ? s.Substring(0, t.Len) : s;
        }
    }

    /// <summary>Converts a stored value to the CLR value sent for a column of type t (throws if it does not fit).</summary>
    public static object ToWire(object v, SqlType t)
    {
        v = Null(v);
        if (v == null) return null;
        return t.Name switch
        {
            "int" => checked((int)ToLong(v).Value),
            "bigint" => ToLong(v).Value,
            "smallint" => checked((short)ToLong(v).Value),
            "tinyint" => checked((byte)ToLong(v).Value),
            "bit" => ToDouble(v) != 0,
            "float" => ToDouble(v).Value,
            "real" => (float)ToDouble(v).Value,
            "decimal" => Math.Round(v is string ds ? decimal.Parse(ds.Trim(), NumberStyles.Float, Inv) : (decimal)ToDouble(v).Value, Math.Min(t.Scale, 28), MidpointRounding.AwayFromZero),
            "datetime" => ToDate(v),
            "uniqueidentifier" => v is byte[] b && b.Length == 16 ? new Guid(b) : System.Guid.Parse(ToStr(v)),
            "varbinary" => v is byte[] ? v : Encoding.UTF8.GetBytes(ToStr(v)),
            _ => ToStr(v)
        };
    }

    /// <summary>Type of a runtime value when nothing else is known.</summary>
    public static SqlType TypeOfValue(object v) => Null(v) switch
    {
        long l => l is >= int.MinValue and <= int.MaxValue ? SqlType.Int : SqlType.BigInt,
        double => SqlType.Float,
        byte[] => SqlType.Binary,
        string s => s.Length > 4000 ? SqlType.Text : SqlType.NVarChar,
        _ => null
    };
}

/// <summary>A T-SQL error to be sent to the client as an ERROR token.</summary>
public class SqlError : Exception
{
    public int Number; public byte Class;
    public SqlError(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; }
}

/// <summary>The T-SQL built-in functions that SQLite lacks or has with other semantics, registered on each connection.</summary>
public static class Funcs
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static object N(object v) => Conv.Null(v);
    static string S(object v) => Conv.ToStr(v);
    static long L(object v) => Conv.ToLong(v) ?? 0;

    public static void Register(Session s)
    {
        var c = s.Conn;
        void F(string name, Func<object[], object> f) => c.CreateFunction<object>(name, a => { try { return f(a) ?? DBNull.Value; } catch (SqlError) { throw; } catch (Exception e) { throw new SqlError(8114, $"{name}: {e.Message}"); } });
        F("t_getdate", a => Conv.DtText(DateTime.Now));
        F("t_len", a => N(a[0]) == null ? null : (object)(long)S(a[0]).TrimEnd(' ').Length);
        F("t_datalength", a => N(a[0]) switch { null => null, byte[] b => (long)b.Length, var o => (long)Encoding.Unicode.GetByteCount(S(o)) });
        F("t_left", a => N(a[0]) == null || N(a[1]) == null ? null : Left(S(a[0]), L(a[1])));
        F("t_right", a => N(a[0]) == null || N(a[1]) == null ? null : Right(S(a[0]), L(a[1])));
        F("t_substring", a => N(a[0]) == null ? null : Substring(S(a[0]), L(a[1]), L(a[2])));
        F("t_charindex", a => N(a[0]) == null || N(a[1]) == null ? null : (object)CharIndex(S(a[0]), S(a[1]), a.Length > 2 ? L(a[2]) : 1));
        F("t_patindex", a => N(a[0]) == null || N(a[1]) == null ? null : (object)PatIndex(S(a[0]), S(a[1])));
        F("t_replace", a => N(a[0]) == null || N(a[1]) == null || N(a[2]) == null ? null : S(a[1]) == "" ? S(a[0]) : Regex.Replace(S(a[0]), Regex.Escape(S(a[1])), S(a[2]).Replace("$", "$$"), RegexOptions.IgnoreCase));
        F("t_str", a => N(a[0]) == null ? null : Str(Conv.ToDouble(a[0]).Value, a.Length > 1 ? (int)L(a[1]) : 10, a.Length > 2 ? (int)L(a[2]) : 0));
        F("t_space", a => N(a[0]) == null ? null : new string(' ', (int)Math.Max(0, L(a[0]))));
        F("t_replicate", a => N(a[0]) == null ? null : string.Concat(Enumerable.Repeat(S(a[0]), (int)Math.Max(0, L(a[1])))));
        // SQL Server CHAR returns NULL for codes outside 0 to 255. This stub casts any code
        // straight to a UTF-16 character.
        F("t_char", a => N(a[0]) == null ? null : ((char)L(a[0])).ToString());
        F("t_ascii", a => string.IsNullOrEmpty(S(a[0])) ? null : (object)(long)S(a[0])[0]);
        F("t_stuff", a => N(a[0]) == null ? null : Stuff(S(a[0]), (int)L(a[1]), (int)L(a[2]), S(a[3]) ?? ""));
        F("t_reverse", a => N(a[0]) == null ? null : new string(S(a[0]).Reverse().ToArray()));
        F("t_isnumeric", a => Conv.IsNumericText(a[0]) ? 1L : 0L);
        F("t_newid", a => Guid.NewGuid().ToString().ToUpperInvariant());
        F("t_round", a => N(a[0]) == null ? null : N(a[0]) is long l && L(a[1]) >= 0 ? l : a.Length > 2 && L(a[2]) != 0 ? Trunc(Conv.ToDouble(a[0]).Value, (int)L(a[1])) : Round(Conv.ToDouble(a[0]).Value, (int)L(a[1])));
        F("t_floor", a => N(a[0]) switch { null => null, long l => l, var o => Math.Floor(Conv.ToDouble(o).Value) });
        F("t_ceiling", a => N(a[0]) switch { null => null, long l => l, var o => Math.Ceiling(Conv.ToDouble(o).Value) });
        F("t_power", a => N(a[0]) == null ? null : Math.Pow(Conv.ToDouble(a[0]).Value, Conv.ToDouble(a[1]).Value));
        F("t_convert", a => DoConvert(S(a[0]), a[1], a.Length > 2 ? N(a[2]) : null, a.Length > 3 ? L(a[3]) : 0));
        F("t_dt", a => N(a[0]) == null ? null : Conv.TryDate(a[0], out var d) ? Conv.DtText(d) : a[0]);
        F("t_datepart", a => N(a[1]) == null ? null : (object)DatePart(S(a[0]), Conv.ToDate(a[1])));
        F("t_datename", a => N(a[1]) == null ? null : Unit(S(a[0])) == "month" ? Conv.ToDate(a[1]).ToString("MMMM", Inv) : Unit(S(a[0])) == "weekday" ? Conv.ToDate(a[1]).DayOfWeek.ToString() : DatePart(S(a[0]), Conv.ToDate(a[1])).ToString(Inv));
        F("t_datediff", a => N(a[1]) == null || N(a[2]) == null ? null : (object)DateDiff(S(a[0]), Conv.ToDate(a[1]), Conv.ToDate(a[2])));
        F("t_dateadd", a => N(a[1]) == null || N(a[2]) == null ? null : Conv.DtText(DateAdd(S(a[0]), Conv.ToDouble(a[1]).Value, Conv.ToDate(a[2]))));
        F("t_add", a => Add(N(a[0]), N(a[1])));
        F("t_gv", a => s.GlobalVar(S(a[0])));
        F("t_objid", a => N(a[0]) == null ? null : (object)ObjId(S(a[0])));
        F("t_object_id", a => s.ObjectId(S(a[0])));
        F("t_objectproperty", a => s.ObjectProperty(Conv.ToLong(a[0]), S(a[1])));
        F("t_col_length", a => s.ColLength(S(a[0]), S(a[1])));
        F("t_rowcount", a => s.Scalar($"SELECT count(*) FROM {Tx.Q(S(a[0]))}"));
        F("t_xtype", a => (long)(SqlType.Parse(S(a[0]))?.Name switch { "int" => 56, "bigint" => 127, "smallint" => 52, "tinyint" => 48, "bit" => 104, "float" => 62, "real" => 59, "decimal" => 106, "datetime" => 61, "uniqueidentifier" => 36, "varbinary" => 34, _ => 167 }));
        F("t_typelen", a => (long)(SqlType.Parse(S(a[0])) is { } t ? t.Name switch { "int" => 4, "bigint" or "float" or "datetime" => 8, "smallint" => 2, "tinyint" or "bit" => 1, "real" => 4, "decimal" => 17, "uniqueidentifier" => 16, _ => t.Len < 0 ? 16 : t.Len } : 0));
        // T-SQL LIKE: case-insensitive, with [a-z] / [^x] classes and ESCAPE
        c.CreateFunction<object, object, object>("like", (p, v) => Like(p, v, null), true);
        c.CreateFunction<object, object, object, object>("like", (p, v, e) => Like(p, v, e), true);
        c.CreateCollation("CI", (x, y) => string.Compare(x.TrimEnd(' '), y.TrimEnd(' '), StringComparison.OrdinalIgnoreCase));
    }

    static readonly System.Collections.Concurrent.ConcurrentDictionary<string, Regex> likeCache = new();
    static object Like(object p, object v, object esc)
    {
        if (N(p) == null || N(v) == null) return DBNull.Value;
        var pat = S(p); var e = S(esc);
        if (!string.IsNullOrEmpty(e)) pat = Regex.Replace(pat, Regex.Escape(e) + "(.)", m => "[" + m.Groups[1].Value + "]");
        var rx = likeCache.GetOrAdd(pat, x => new Regex("^" + LikeToRegex(x) + "$", RegexOptions.IgnoreCase | RegexOptions.Singleline));
        return rx.IsMatch(S(v).TrimEnd(' ')) || rx.IsMatch(S(v)) ? 1L : 0L;
    }

    /// <summary>
    /// SQL Server takes object ids from its catalog. Here the id is a hash of the lower-cased name,
    /// kept within 30 bits and offset by 1000, so the same name always gives the same id.
    /// </summary>
    public static long ObjId(string name) { uint h = 2166136261; foreach (var ch in name.ToLowerInvariant()) h = (h ^ ch) * 16777619; return (h & 0x3FFFFFFF) + 1000; }

    static string Left(string s, long n) => n < 0 ? throw new SqlError(536, "Invalid length parameter passed to the left function.") : s.Substring(0, (int)Math.Min(n, s.Length));
    static string Right(string s, long n) => n < 0 ? throw new SqlError(536, "Invalid length parameter passed to the right function.") : s.Substring(s.Length - (int)Math.Min(n, s.Length));
    static string Substring(string s, long start, long len)
    {
        if (len < 0) throw new SqlError(537, "Invalid length parameter passed to the substring function.");
        long end = start + len; start = Math.Max(start, 1); end = Math.Min(end, s.Length + 1);
        return end <= start ? "" : s.Substring((int)start - 1, (int)(end - start));
    }
    static long CharIndex(string find, string s, long start)
    {
        if (find == "") return 0; start = Math.Max(start, 1); if (start > s.Length) return 0;
        return s.IndexOf(find, (int)start - 1, StringComparison.OrdinalIgnoreCase) + 1;
    }
    public static string LikeToRegex(string p)
    {
        var sb = new StringBuilder();
        for (int i = 0; i < p.Length; i++)
        {
            char ch = p[i];
            if (ch == '%') sb.Append(".*"); else if (ch == '_') sb.Append('.');
            else if (ch == '[') { int j = p.IndexOf(']', i + 1); if (j < 0) { sb.Append("\\["); continue; } var cls = p.Substring(i + 1, j - i - 1); sb.Append('[').Append(cls.StartsWith("^") ? "^" + Regex.Escape(cls[1..]).Replace("\\-", "-") : Regex.Escape(cls).Replace("\\-", "-")).Append(']'); i = j; }
            else sb.Append(Regex.Escape(ch.ToString()));
        }
        return sb.ToString();
    }
    static long PatIndex(string pat, string s)
    {
        var rx = LikeToRegex(pat);
        if (rx.StartsWith(".*")) rx = rx[2..]; else rx = "^" + rx;
        if (rx.EndsWith(".*")) rx = rx[..^2]; else rx += "$";
        var m = Regex.Match(s, rx, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        return m.Success ? m.Index + 1 : 0;
    }
    static string Str(double v, int len, int dec) { var s = Math.Round(v, Math.Min(dec, 16), MidpointRounding.AwayFromZero).ToString("F" + Math.Min(dec, 16), Inv); return s.Length > len ? new string('*', len) : s.PadLeft(len); }
    static string Stuff(string s, int start, int len, string ins) => start < 1 || start > s.Length ? null : s.Substring(0, start - 1) + ins + s.Substring(Math.Min(s.Length, start - 1 + len));
    static double Round(double v, int n) => n >= 0 ? Math.Round(v, Math.Min(n, 15), MidpointRounding.AwayFromZero) : Math.Round(v / Math.Pow(10, -n), MidpointRounding.AwayFromZero) * Math.Pow(10, -n);
    static double Trunc(double v, int n) { var p = Math.Pow(10, n); return Math.Truncate(v * p) / p; }

    static object Add(object a, object b)
    {
        if (a == null || b == null) return null;
        if (a is string sa && b is string sb) return sa + sb;
        if (a is byte[] ba && b is byte[] bb) return ba.Concat(bb).ToArray();
        if (a is string da && da.Trim() != "" && !Conv.IsNumericText(da) && Conv.TryDate(da, out var d1)) return Conv.DtText(d1.AddDays(Conv.ToDouble(b).Value));
        if (a is long la && b is long lb) return la + lb;
        if (a is string && b is long) return Conv.ToLong(a) + (long)b;
        if (b is string && a is long) return (long)a + Conv.ToLong(b);
        return Conv.ToDouble(a) + Conv.ToDouble(b);
    }

    static object DoConvert(string type, object v, object style, long scale = 0)
    {
        var t = SqlType.Parse(type) ?? throw new SqlError(243, $"Type {type} is not a defined system type.");
        v = N(v);
        if (v == null) return null;
        if (t.IsString && scale > 0 && v is long or double) v = Conv.ToDouble(v).Value.ToString("F" + scale, Inv);
        if (t.IsString && style != null && (v is string sv && sv.Trim() != "" && !Conv.IsNumericText(v)) && Conv.TryDate(v, out var d))
        {
            string f = Conv.ToLong(style) switch
            {
                120 or 20 => "yyyy-MM-dd HH:mm:ss", 121 or 21 or 25 => "yyyy-MM-dd HH:mm:ss.fff", 23 => "yyyy-MM-dd", 112 => "yyyyMMdd", 102 => "yyyy.MM.dd",
                111 => "yyyy/MM/dd", 101 => "MM/dd/yyyy", 103 => "dd/MM/yyyy", 104 => "dd.MM.yyyy", 105 => "dd-MM-yyyy", 110 => "MM-dd-yyyy", 108 or 8 or 24 => "HH:mm:ss",
                114 => "HH:mm:ss:fff", 126 => "yyyy-MM-ddTHH:mm:ss.fff", 12 => "yyMMdd", 11 => "yy/MM/dd", 1 => "MM/dd/yy", 2 => "yy.MM.dd", 3 => "dd/MM/yy", _ => "MMM d yyyy h:mmtt"
            };
            var r = d.ToString(f, Inv);
            return t.Len > 0 && r.Length > t.Len ? r.Substring(0, t.Len) : r;
        }
        if (t.Name == "int" && v is string s && s.Trim() != "" && !Conv.IsNumericText(s)) throw new SqlError(245, $"Conversion failed when converting the varchar value '{s}' to data type int.");
        return Conv.ToStore(v, t);
    }

    public static string Unit(string u) => u.ToLowerInvariant() switch
    {
        "year" or "yy" or "yyyy" => "year", "quarter" or "qq" or "q" => "quarter", "month" or "mm" or "m" => "month", "dayofyear" or "dy" or "y" => "dayofyear",
        "day" or "dd" or "d" => "day", "week" or "wk" or "ww" => "week", "weekday" or "dw" or "w" => "weekday", "hour" or "hh" => "hour", "minute" or "mi" or "n" => "minute",
        "second" or "ss" or "s" => "second", "millisecond" or "ms" => "millisecond", var x => throw new SqlError(155, $"'{x}' is not a recognized datepart option.")
    };
    /// <summary>
    /// SQL Server's week and weekday parts depend on SET DATEFIRST. This stub fixes Sunday as the
    /// first day, the same as the us_english default, so Sunday gives weekday 1.
    /// </summary>
    static long DatePart(string u, DateTime d) => Unit(u) switch
    {
        "year" => d.Year, "quarter" => (d.Month + 2) / 3, "month" => d.Month, "dayofyear" => d.DayOfYear, "day" => d.Day, "week" => (d.DayOfYear + (int)new DateTime(d.Year, 1, 1).DayOfWeek - 1) / 7 + 1,
        "weekday" => (int)d.DayOfWeek + 1, "hour" => d.Hour, "minute" => d.Minute, "second" => d.Second, _ => d.Millisecond
    };
    static long DateDiff(string u, DateTime a, DateTime b) => Unit(u) switch
    {
        "year" => b.Year - a.Year, "quarter" => (b.Year - a.Year) * 4 + (b.Month + 2) / 3 - (a.Month + 2) / 3, "month" => (b.Year - a.Year) * 12 + b.Month - a.Month,
        "day" or "dayofyear" or "weekday" => (long)(b.Date - a.Date).TotalDays, "week" => (long)((b.Date.AddDays(-(int)b.DayOfWeek) - a.Date.AddDays(-(int)a.DayOfWeek)).TotalDays / 7),
        "hour" => (long)(Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)).TotalHours, "minute" => (long)(Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)).TotalMinutes,
        "second" => (long)(Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)).TotalSeconds, _ => (long)(b - a).TotalMilliseconds
    };
    static DateTime Trunc(DateTime d, long ticks) => new(d.Ticks - d.Ticks % ticks);
    static DateTime DateAdd(string u, double n, DateTime d) => Unit(u) switch
    {
        "year" => d.AddYears((int)n), "quarter" => d.AddMonths((int)n * 3), "month" => d.AddMonths((int)n), "week" => d.AddDays((int)n * 7),
        "hour" => d.AddHours((int)n), "minute" => d.AddMinutes((int)n), "second" => d.AddSeconds((int)n), "millisecond" => d.AddMilliseconds((int)n), _ => d.AddDays((int)n)
    };
}
