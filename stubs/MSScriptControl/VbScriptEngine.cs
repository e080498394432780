// Part of the stand-in for the MSScriptControl COM class (VBScript engine), which cannot be had here.
// A small VBScript reader: it turns VBScript expressions into NCalc expression trees (NCalc evaluates them)
// and runs the statements a formula body uses: Dim, assignment, If/ElseIf/Else/End If (block and one-line),
// Exit Function, procedure calls such as MsgBox "text", and Function/Sub definitions.
using System;
using System.Collections.Generic;
using System.Globalization;
using NCalc;

namespace MSScriptControl
{
    internal sealed class VbScriptEngine
    {
        private const string Prefix = "vbs_";
        private static readonly StringComparer NoCase = StringComparer.OrdinalIgnoreCase;

        private readonly ScriptControlClass _owner;
        private Dictionary<string, object> _globals = new Dictionary<string, object>(NoCase);
        private Dictionary<string, Proc> _procs = new Dictionary<string, Proc>(NoCase);

        public VbScriptEngine(ScriptControlClass owner) { _owner = owner; }

        public void Reset()
        {
            _globals = new Dictionary<string, object>(NoCase);
            _procs = new Dictionary<string, Proc>(NoCase);
        }

        public object Eval(string expression)
        {
            var p = new Parser(Lexer.Read(expression ?? ""));
            LogicalExpression ast = p.ParseExpression();
            p.ExpectEnd();
            return Evaluate(ast, new Frame(this, null));
        }

        public void AddCode(string code)
        {
            var p = new Parser(Lexer.Read(code ?? ""));
            var globalCode = new List<Stmt>();
            foreach (object item in p.ParseModule())
            {
                var proc = item as Proc;
                if (proc != null) _procs[proc.Name] = proc;
                else globalCode.Add((Stmt)item);
            }
            Execute(globalCode, new Frame(this, null));
        }

        public object Run(string name, object[] args)
        {
            Proc proc;
            if (name == null || !_procs.TryGetValue(name, out proc))
                throw new MissingMethodException("Procedure not found: " + name);
            return Call(proc, args);
        }

        private object Call(Proc proc, object[] args)
        {
            if (args.Length != proc.Params.Count)
                throw new ArgumentException("Wrong number of arguments: " + proc.Name);
            var locals = new Dictionary<string, object>(NoCase);
            for (int i = 0; i < args.Length; i++) locals[proc.Params[i]] = args[i];
            if (proc.IsFunction) locals[proc.Name] = null; // Empty until the body assigns the function name
            Execute(proc.Body, new Frame(this, locals));
            object result;
            return proc.IsFunction && locals.TryGetValue(proc.Name, out result) ? result : null;
        }

        // ---------------------------------------------------------------- statements

        /// <summary>Runs the statements; returns True when an Exit Function/Sub was met.</summary>
        private bool Execute(List<Stmt> body, Frame frame)
        {
            foreach (Stmt s in body)
            {
                if (s is DimStmt)
                {
                    foreach (string n in ((DimStmt)s).Names) frame.Declare(n);
                }
                else if (s is AssignStmt)
                {
                    var a = (AssignStmt)s;
                    frame.Set(a.Name, Evaluate(a.Value, frame));
                }
                else if (s is CallStmt)
                {
                    var c = (CallStmt)s;
                    var args = new object[c.Args.Count];
                    for (int i = 0; i < args.Length; i++) args[i] = Evaluate(c.Args[i], frame);
                    CallFunction(c.Name, args);
                }
                else if (s is IfStmt)
                {
                    var f = (IfStmt)s;
                    List<Stmt> chosen = f.Else;
                    foreach (var branch in f.Branches)
                    {
                        if (ToBool(Evaluate(branch.Key, frame))) { chosen = branch.Value; break; }
                    }
                    if (chosen != null && Execute(chosen, frame)) return true;
                }
                else if (s is ExitStmt)
                {
                    return true;
                }
            }
            return false;
        }

        // ---------------------------------------------------------------- expressions (evaluated by NCalc)

        private object Evaluate(LogicalExpression ast, Frame frame)
        {
            var config = ExpressionConfiguration.FromOptions(
                ExpressionOptions.NoCache | ExpressionOptions.AllowNullParameter |
                ExpressionOptions.ArithmeticNullOrEmptyStringAsZero);
            var e = new Expression(ast, config, null, CultureInfo.CurrentCulture, null);
            e.EvaluateParameter += (name, args) => { args.Result = frame.Get(name); };
            e.EvaluateFunction += (name, args) =>
            {
                if (!name.StartsWith(Prefix, StringComparison.Ordinal)) return;
                var values = new object[args.Parameters.Count];
                for (int i = 0; i < values.Length; i++) values[i] = args.Parameters.Evaluate(i);
                args.Result = CallFunction(name.Substring(Prefix.Length), values);
            };
            return e.Evaluate();
        }

        /// <summary>VBScript functions NCalc has no equal for, and the script's own Functions.</summary>
        private object CallFunction(string name, object[] a)
        {
            Proc proc;
            if (_procs.TryGetValue(name, out proc)) return Call(proc, a);
            switch (name.ToLowerInvariant())
            {
                // Division by zero differs from VBScript: "/" divides as doubles here, so 1 / 0
                // gives Infinity and 0 / 0 gives NaN, where VBScript raises "Division by zero".
                case "div": return ToDouble(a[0]) / ToDouble(a[1]);
                case "intdiv":
                    {
                        long d = ToLong(a[1]);
                        if (d == 0) throw new DivideByZeroException("Division by zero");
                        return ToLong(a[0]) / d;
                    }
                case "mod":
                    {
                        long d = ToLong(a[1]);
                        if (d == 0) throw new DivideByZeroException("Division by zero");
                        return ToLong(a[0]) % d;
                    }
                case "concat": return ToStr(a[0]) + ToStr(a[1]);
                // Xor turns both sides into Booleans and returns a Boolean, so 6 Xor 3 gives False
                // here, where VBScript's Xor works bit by bit on numbers and gives 5.
                case "xor": return ToBool(a[0]) ^ ToBool(a[1]);
                case "cdbl": return ToDouble(a[0]);
                // CInt returns a long here with no range check, where VBScript's CInt returns an
                // Integer and raises Overflow outside -32768 to 32767.
                case "cint":
                case "clng": return ToLong(a[0]);
                case "cstr": return ToStr(a[0]);
                case "cbool": return ToBool(a[0]);
                // Log of zero gives -Infinity and Log of a negative number gives NaN here, where
                // VBScript raises "Invalid procedure call or argument".
                case "log": return Math.Log(ToDouble(a[0]));
                case "len": return (long)ToStr(a[0]).Length;
                case "left": return Left(ToStr(a[0]), (int)ToLong(a[1]));
                case "right":
                    {
                        string s = ToStr(a[0]);
                        int n = Math.Min((int)ToLong(a[1]), s.Length);
                        return s.Substring(s.Length - n);
                    }
                case "mid":
                    {
                        string s = ToStr(a[0]);
                        int start = (int)ToLong(a[1]) - 1;
                        if (start >= s.Length) return "";
                        string rest = s.Substring(start);
                        return a.Length > 2 ? Left(rest, (int)ToLong(a[2])) : rest;
                    }
                case "trim": return ToStr(a[0]).Trim(' ');
                case "ltrim": return ToStr(a[0]).TrimStart(' ');
                case "rtrim": return ToStr(a[0]).TrimEnd(' ');
                case "ucase": return ToStr(a[0]).ToUpper();
                case "lcase": return ToStr(a[0]).ToLower();
                case "isnumeric":
                    {
                        double d;
                        return a[0] != null && !(a[0] is bool) &&
                               double.TryParse(ToStr(a[0]), NumberStyles.Float, CultureInfo.CurrentCulture, out d);
                    }
                case "msgbox":
                    if (!_owner.AllowUI) throw new InvalidOperationException("Permission denied: MsgBox");
                    // Only the prompt is used here, and any buttons or title arguments are
                    // ignored. The box always has one OK button and the title "VBScript", so 1
                    // always comes back. VBScript's MsgBox honours those arguments and returns the
                    // button clicked.
                    System.Windows.Forms.MessageBox.Show(ToStr(a.Length > 0 ? a[0] : null), "VBScript");
                    return 1L; // vbOK
            }
            throw new MissingMethodException("Type mismatch: '" + name + "'");
        }

        private static string Left(string s, int n) { return s.Substring(0, Math.Min(n, s.Length)); }

        internal static double ToDouble(object v)
        {
            if (v == null) return 0;
            if (v is bool) return (bool)v ? -1 : 0;
            string s = v as string;
            if (s != null)
            {
                if (s.Trim() == "") throw new InvalidCastException("Type mismatch: \"" + s + "\"");
                return double.Parse(s, NumberStyles.Float, CultureInfo.CurrentCulture);
            }
            return Convert.ToDouble(v, CultureInfo.CurrentCulture);
        }

        /// <summary>VBScript's CLng: rounds half to even.</summary>
        internal static long ToLong(object v) { return (long)Math.Round(ToDouble(v), MidpointRounding.ToEven); }

        internal static string ToStr(object v)
        {
            if (v == null) return "";
            if (v is bool) return (bool)v ? "True" : "False";
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        internal static bool ToBool(object v)
        {
            if (v == null) return false;
            if (v is bool) return (bool)v;
            string s = v as string;
            if (s != null)
            {
                if (NoCase.Equals(s, "True")) return true;
                if (NoCase.Equals(s, "False")) return false;
            }
            return ToDouble(v) != 0;
        }

        // ---------------------------------------------------------------- variables

        private sealed class Frame
        {
            private readonly VbScriptEngine _engine;
            private readonly Dictionary<string, object> _locals; // null in global code

            public Frame(VbScriptEngine engine, Dictionary<string, object> locals) { _engine = engine; _locals = locals; }

            public void Declare(string name)
            {
                var scope = _locals ?? _engine._globals;
                if (!scope.ContainsKey(name)) scope[name] = null;
            }

            public void Set(string name, object value)
            {
                if (_locals != null && (_locals.ContainsKey(name) || !_engine._globals.ContainsKey(name)))
                    _locals[name] = value;
                else
                    _engine._globals[name] = value;
            }

            public object Get(string name)
            {
                object v;
                if (_locals != null && _locals.TryGetValue(name, out v)) return v;
                if (_engine._globals.TryGetValue(name, out v)) return v;
                Proc proc;
                if (_engine._procs.TryGetValue(name, out proc)) return _engine.Call(proc, new object[0]);
                switch (name.ToLowerInvariant())
                {
                    case "vbcrlf": return "\r\n";
                    case "vbcr": return "\r";
                    case "vblf": return "\n";
                    case "vbtab": return "\t";
                }
                return null; // an undeclared variable is Empty
            }
        }

        // ---------------------------------------------------------------- syntax tree of statements

        internal abstract class Stmt { }
        internal sealed class DimStmt : Stmt { public List<string> Names = new List<string>(); }
        internal sealed class AssignStmt : Stmt { public string Name; public LogicalExpression Value; }
        internal sealed class CallStmt : Stmt { public string Name; public List<LogicalExpression> Args = new List<LogicalExpression>(); }
        internal sealed class ExitStmt : Stmt { }
        internal sealed class IfStmt : Stmt
        {
            public List<KeyValuePair<LogicalExpression, List<Stmt>>> Branches = new List<KeyValuePair<LogicalExpression, List<Stmt>>>();
            public List<Stmt> Else;
        }
        internal sealed class Proc
        {
            public string Name;
            public bool IsFunction;
            public List<string> Params = new List<string>();
            public List<Stmt> Body;
        }

        // ---------------------------------------------------------------- lexer

        internal enum TokKind { Num, Str, Id, Op, Eol, End }

        internal sealed class Tok
        {
            public TokKind Kind;
            public string Text;
            public object Value;
            public bool Is(string word) { return (Kind == TokKind.Id || Kind == TokKind.Op) && NoCase.Equals(Text, word); }
            public override string ToString() { return Kind == TokKind.Eol ? "end of line" : Kind == TokKind.End ? "end of script" : Text; }
        }

        internal static class Lexer
        {
            public static List<Tok> Read(string src)
            {
                var toks = new List<Tok>();
                int i = 0, n = src.Length;
                while (i < n)
                {
                    char c = src[i];
                    if (c == '\r' || c == '\n')
                    {
                        Add(toks, TokKind.Eol, "\n", null);
                        i++;
                    }
                    else if (c == ' ' || c == '\t' || c == '\u3000')
                    {
                        i++;
                    }
                    else if (c == '\'')
                    {
                        while (i < n && src[i] != '\r' && src[i] != '\n') i++;
                    }
                    else if (c == '_' && RestOfLineBlank(src, i + 1))
                    {
                        // line continuation
                        i++;
                        while (i < n && src[i] != '\r' && src[i] != '\n') i++;
                        if (i < n && src[i] == '\r') i++;
                        if (i < n && src[i] == '\n') i++;
                    }
                    else if (c == '"')
                    {
                        var sb = new System.Text.StringBuilder();
                        i++;
                        while (true)
                        {
                            if (i >= n) throw new FormatException("Unterminated string constant");
                            if (src[i] == '"')
                            {
                                if (i + 1 < n && src[i + 1] == '"') { sb.Append('"'); i += 2; continue; }
                                i++;
                                break;
                            }
                            sb.Append(src[i++]);
                        }
                        Add(toks, TokKind.Str, sb.ToString(), sb.ToString());
                    }
                    else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(src[i + 1])))
                    {
                        int start = i;
                        while (i < n && char.IsDigit(src[i])) i++;
                        bool real = false;
                        if (i < n && src[i] == '.') { real = true; i++; while (i < n && char.IsDigit(src[i])) i++; }
                        if (i < n && (src[i] == 'e' || src[i] == 'E'))
                        {
                            int j = i + 1;
                            if (j < n && (src[j] == '+' || src[j] == '-')) j++;
                            if (j < n && char.IsDigit(src[j]))
                            {
                                real = true;
                                i = j;
                                while (i < n && char.IsDigit(src[i])) i++;
                            }
                        }
                        string text = src.Substring(start, i - start);
                        long l;
                        object value = !real && long.TryParse(text, NumberStyles.None, CultureInfo.InvariantCulture, out l)
                            ? (object)l
                            : double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
                        Add(toks, TokKind.Num, text, value);
                    }
                    else if (c == '&' && i + 2 < n && (src[i + 1] == 'h' || src[i + 1] == 'H') && Uri.IsHexDigit(src[i + 2]))
                    {
                        int start = i + 2;
                        i = start;
                        while (i < n && Uri.IsHexDigit(src[i])) i++;
                        if (i < n && src[i] == '&') i++;
                        string hex = src.Substring(start, i - start).TrimEnd('&');
                        // The value is the plain hex number, so &HFFFF gives 65535 here. VBScript
                        // reads a hex literal that fits in 16 bits as an Integer, so there &HFFFF
                        // is -1. A trailing & is skipped here rather than marking a Long.
                        Add(toks, TokKind.Num, "&H" + hex, long.Parse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture));
                    }
                    else if (char.IsLetter(c))
                    {
                        int start = i;
                        while (i < n && (char.IsLetterOrDigit(src[i]) || src[i] == '_')) i++;
                        string word = src.Substring(start, i - start);
                        if (NoCase.Equals(word, "Rem") && (toks.Count == 0 || toks[toks.Count - 1].Kind == TokKind.Eol || toks[toks.Count - 1].Text == ":"))
                        {
                            while (i < n && src[i] != '\r' && src[i] != '\n') i++;
                            continue;
                        }
                        Add(toks, TokKind.Id, word, null);
                    }
                    else if (c == '[')
                    {
                        int end = src.IndexOf(']', i + 1);
                        if (end < 0) throw new FormatException("Expected ']'");
                        Add(toks, TokKind.Id, src.Substring(i + 1, end - i - 1), null);
                        i = end + 1;
                    }
                    else
                    {
                        string two = i + 1 < n ? src.Substring(i, 2) : "";
                        if (two == "<=" || two == ">=" || two == "<>")
                        {
                            Add(toks, TokKind.Op, two, null);
                            i += 2;
                        }
                        else if ("+-*/\\^&=<>(),:".IndexOf(c) >= 0)
                        {
                            Add(toks, TokKind.Op, c.ToString(), null);
                            i++;
                        }
                        else
                        {
                            throw new FormatException("Invalid character '" + c + "'");
                        }
                    }
                }
                Add(toks, TokKind.End, "", null);
                return toks;
            }

            private static bool RestOfLineBlank(string src, int i)
            {
                for (; i < src.Length && src[i] != '\r' && src[i] != '\n'; i++)
                    if (src[i] != ' ' && src[i] != '\t') return false;
                return true;
            }

            private static void Add(List<Tok> toks, TokKind kind, string text, object value)
            {
                toks.Add(new Tok { Kind = kind, Text = text, Value = value });
            }
        }

        // ---------------------------------------------------------------- parser

        internal sealed class Parser
        {
            private readonly List<Tok> _t;
            private int _p;

            public Parser(List<Tok> tokens) { _t = tokens; }

            private Tok Cur { get { return _t[_p]; } }
            private Tok Peek(int k) { return _t[Math.Min(_p + k, _t.Count - 1)]; }
            private Tok Next() { Tok t = _t[_p]; if (_p < _t.Count - 1) _p++; return t; }

            private bool AtStatementEnd { get { return Cur.Kind == TokKind.Eol || Cur.Kind == TokKind.End || Cur.Is(":"); } }

            private void Expect(string word)
            {
                if (!Cur.Is(word)) throw new FormatException("Expected '" + word + "' but found " + Cur);
                Next();
            }

            private string ExpectName()
            {
                if (Cur.Kind != TokKind.Id) throw new FormatException("Expected identifier but found " + Cur);
                return Next().Text;
            }

            public void ExpectEnd()
            {
                while (Cur.Kind == TokKind.Eol) Next();
                if (Cur.Kind != TokKind.End) throw new FormatException("Expected end of statement but found " + Cur);
            }

            private void SkipSeparators()
            {
                while (Cur.Kind == TokKind.Eol || Cur.Is(":")) Next();
            }

            /// <summary>Procedures (Proc) and global statements (Stmt) in script order.</summary>
            public List<object> ParseModule()
            {
                var items = new List<object>();
                while (true)
                {
                    SkipSeparators();
                    if (Cur.Kind == TokKind.End) return items;
                    // Option lines are skipped, so Option Explicit has no effect here. An
                    // undeclared name still reads as Empty through Frame.Get, where VBScript
                    // raises "Variable is undefined".
                    if (Cur.Is("Option")) { while (!AtStatementEnd) Next(); continue; }
                    int save = _p;
                    if (Cur.Is("Public") || Cur.Is("Private")) Next();
                    if (Cur.Is("Function") || Cur.Is("Sub"))
                    {
                        items.Add(ParseProc());
                        continue;
                    }
                    _p = save;
                    items.Add(ParseStatement(false));
                }
            }

            private Proc ParseProc()
            {
                var proc = new Proc { IsFunction = Next().Is("Function") };
                proc.Name = ExpectName();
                if (Cur.Is("("))
                {
                    Next();
                    while (!Cur.Is(")"))
                    {
                        // ByVal and ByRef are read and dropped. Call copies every argument into
                        // the callee's own locals, so assigning to a parameter never changes the
                        // caller's variable, unlike VBScript, where ByRef is the default.
                        if (Cur.Is("ByVal") || Cur.Is("ByRef")) Next();
                        proc.Params.Add(ExpectName());
                        if (Cur.Is(",")) Next();
                        else if (!Cur.Is(")")) throw new FormatException("Expected ')' but found " + Cur);
                    }
                    Next();
                }
                string kind = proc.IsFunction ? "Function" : "Sub";
                proc.Body = ParseBlock(kind);
                Expect("End");
                Expect(kind);
                return proc;
            }

            /// <summary>Statements up to (not including) "End kind", "Else", "ElseIf" or "End If".</summary>
            private List<Stmt> ParseBlock(string endKind)
            {
                var body = new List<Stmt>();
                while (true)
                {
                    SkipSeparators();
                    if (Cur.Kind == TokKind.End) throw new FormatException("Expected 'End " + endKind + "'");
                    if (Cur.Is("End") && Peek(1).Is(endKind)) return body;
                    if (Cur.Is("Else") || Cur.Is("ElseIf")) return body;
                    if (Cur.Is("End") && Peek(1).Is("If")) return body;
                    body.Add(ParseStatement(false));
                }
            }

            /// <summary>
            /// Only Dim, If, Exit Function/Sub, Call, assignment and procedure calls are served,
            /// where VBScript also has For, Do, While, Select Case and On Error. These fail here.
            /// "For i = 1 To 3" reads For as a call name and throws FormatException at To, and a
            /// lone word such as Do becomes a call that fails at run time.
            /// </summary>
            private Stmt ParseStatement(bool inLineIf)
            {
                Tok t = Cur;
                if (t.Kind != TokKind.Id) throw new FormatException("Expected statement but found " + t);
                if (t.Is("Dim"))
                {
                    Next();
                    var d = new DimStmt();
                    // Dim takes plain names only, so "Dim a(5)" stops at "(" with a
                    // FormatException, where VBScript declares an array.
                    d.Names.Add(ExpectName());
                    while (Cur.Is(",")) { Next(); d.Names.Add(ExpectName()); }
                    EndOfStatement(inLineIf);
                    return d;
                }
                if (t.Is("If")) return ParseIf();
                if (t.Is("Exit"))
                {
                    Next();
                    if (!(Cur.Is("Function") || Cur.Is("Sub"))) throw new FormatException("Expected 'Function' or 'Sub' after 'Exit'");
                    Next();
                    EndOfStatement(inLineIf);
                    return new ExitStmt();
                }
                if (t.Is("Call"))
                {
                    Next();
                    var c = new CallStmt { Name = ExpectName() };
                    if (Cur.Is("("))
                    {
                        Next();
                        ParseArgs(c.Args);
                    }
                    EndOfStatement(inLineIf);
                    return c;
                }
                if (t.Is("Let") || t.Is("Set")) Next();
                string name = ExpectName();
                if (Cur.Is("="))
                {
                    Next();
                    var a = new AssignStmt { Name = name, Value = ParseExpression() };
                    EndOfStatement(inLineIf);
                    return a;
                }
                var call = new CallStmt { Name = name };
                if (Cur.Is("(") && ParenthesesEndStatement(inLineIf))
                {
                    Next();
                    ParseArgs(call.Args);
                }
                else if (!AtStatementEnd && !(inLineIf && Cur.Is("Else")))
                {
                    call.Args.Add(ParseExpression());
                    while (Cur.Is(",")) { Next(); call.Args.Add(ParseExpression()); }
                }
                EndOfStatement(inLineIf);
                return call;
            }

            /// <summary>True when the "(" at the cursor closes just before the end of the statement: name(a, b).</summary>
            private bool ParenthesesEndStatement(bool inLineIf)
            {
                int depth = 0;
                for (int k = _p; k < _t.Count; k++)
                {
                    Tok t = _t[k];
                    if (t.Is("(")) depth++;
                    else if (t.Is(")") && --depth == 0)
                    {
                        Tok after = _t[Math.Min(k + 1, _t.Count - 1)];
                        return after.Kind == TokKind.Eol || after.Kind == TokKind.End || after.Is(":") || (inLineIf && after.Is("Else"));
                    }
                    else if (t.Kind == TokKind.Eol || t.Kind == TokKind.End) return false;
                }
                return false;
            }

            private void EndOfStatement(bool inLineIf)
            {
                if (AtStatementEnd || (inLineIf && Cur.Is("Else"))) return;
                throw new FormatException("Expected end of statement but found " + Cur);
            }

            private Stmt ParseIf()
            {
                var s = new IfStmt();
                Expect("If");
                LogicalExpression cond = ParseExpression();
                Expect("Then");
                if (!(Cur.Kind == TokKind.Eol || Cur.Kind == TokKind.End))
                {
                    // one-line If: If c Then s1 : s2 Else s3 : s4
                    s.Branches.Add(new KeyValuePair<LogicalExpression, List<Stmt>>(cond, ParseLineStatements()));
                    if (Cur.Is("Else"))
                    {
                        Next();
                        s.Else = ParseLineStatements();
                    }
                    if (Cur.Is("End") && Peek(1).Is("If")) { Next(); Next(); }
                    return s;
                }
                s.Branches.Add(new KeyValuePair<LogicalExpression, List<Stmt>>(cond, ParseBlock("If")));
                while (true)
                {
                    if (Cur.Is("ElseIf"))
                    {
                        Next();
                        LogicalExpression c = ParseExpression();
                        Expect("Then");
                        s.Branches.Add(new KeyValuePair<LogicalExpression, List<Stmt>>(c, ParseBlock("If")));
                    }
                    else if (Cur.Is("Else"))
                    {
                        Next();
                        if (Cur.Is("If")) throw new FormatException("Use 'ElseIf'");
                        s.Else = ParseBlock("If");
                    }
                    else
                    {
                        Expect("End");
                        Expect("If");
                        return s;
                    }
                }
            }

            private List<Stmt> ParseLineStatements()
            {
                var list = new List<Stmt>();
                while (true)
                {
                    while (Cur.Is(":")) Next();
                    if (Cur.Kind == TokKind.Eol || Cur.Kind == TokKind.End || Cur.Is("Else")) return list;
                    if (Cur.Is("End") && Peek(1).Is("If")) return list;
                    list.Add(ParseStatement(true));
                }
            }

            private void ParseArgs(List<LogicalExpression> args)
            {
                // cursor is after "("
                if (Cur.Is(")")) { Next(); return; }
                while (true)
                {
                    args.Add(ParseExpression());
                    if (Cur.Is(",")) { Next(); continue; }
                    Expect(")");
                    return;
                }
            }

            // Operator precedence, lowest first: Imp/Eqv (not served), Xor, Or, And, Not, comparisons, &, + -, Mod, \, * /, unary -, ^.

            public LogicalExpression ParseExpression() { return ParseXor(); }

            private LogicalExpression ParseXor()
            {
                LogicalExpression left = ParseOr();
                while (Cur.Is("Xor")) { Next(); left = Fn("xor", left, ParseOr()); }
                return left;
            }

            private LogicalExpression ParseOr()
            {
                LogicalExpression left = ParseAnd();
                // NCalc's Or and And, and the Not built in ParseNot, work on truth values here, so
                // 5 And 3 gives True. VBScript's And, Or and Not work bit by bit on numbers, so 5
                // And 3 is 1 and Not 0 is -1.
                while (Cur.Is("Or")) { Next(); left = new BinaryExpression(BinaryExpressionType.Or, left, ParseAnd()); }
                return left;
            }

            private LogicalExpression ParseAnd()
            {
                LogicalExpression left = ParseNot();
                while (Cur.Is("And")) { Next(); left = new BinaryExpression(BinaryExpressionType.And, left, ParseNot()); }
                return left;
            }

            private LogicalExpression ParseNot()
            {
                if (Cur.Is("Not")) { Next(); return new UnaryExpression(UnaryExpressionType.Not, ParseNot()); }
                return ParseCompare();
            }

            private LogicalExpression ParseCompare()
            {
                LogicalExpression left = ParseConcat();
                while (true)
                {
                    BinaryExpressionType type;
                    if (Cur.Is("=")) type = BinaryExpressionType.Equal;
                    else if (Cur.Is("<>")) type = BinaryExpressionType.NotEqual;
                    else if (Cur.Is("<")) type = BinaryExpressionType.Lesser;
                    else if (Cur.Is(">")) type = BinaryExpressionType.Greater;
                    else if (Cur.Is("<=")) type = BinaryExpressionType.LesserOrEqual;
                    else if (Cur.Is(">=")) type = BinaryExpressionType.GreaterOrEqual;
                    else return left;
                    Next();
                    left = new BinaryExpression(type, left, ParseConcat());
                }
            }

            private LogicalExpression ParseConcat()
            {
                LogicalExpression left = ParseAdd();
                while (Cur.Is("&")) { Next(); left = Fn("concat", left, ParseAdd()); }
                return left;
            }

            private LogicalExpression ParseAdd()
            {
                LogicalExpression left = ParseMod();
                while (Cur.Is("+") || Cur.Is("-"))
                {
                    var type = Next().Is("+") ? BinaryExpressionType.Plus : BinaryExpressionType.Minus;
                    left = new BinaryExpression(type, left, ParseMod());
                }
                return left;
            }

            private LogicalExpression ParseMod()
            {
                LogicalExpression left = ParseIntDiv();
                while (Cur.Is("Mod")) { Next(); left = Fn("mod", left, ParseIntDiv()); }
                return left;
            }

            private LogicalExpression ParseIntDiv()
            {
                LogicalExpression left = ParseMul();
                while (Cur.Is("\\")) { Next(); left = Fn("intdiv", left, ParseMul()); }
                return left;
            }

            private LogicalExpression ParseMul()
            {
                LogicalExpression left = ParseUnary();
                while (Cur.Is("*") || Cur.Is("/"))
                {
                    if (Next().Is("*")) left = new BinaryExpression(BinaryExpressionType.Times, left, ParseUnary());
                    else left = Fn("div", left, ParseUnary()); // "/" always gives a Double
                }
                return left;
            }

            private LogicalExpression ParseUnary()
            {
                if (Cur.Is("-")) { Next(); return new UnaryExpression(UnaryExpressionType.Negate, ParseUnary()); }
                if (Cur.Is("+")) { Next(); return ParseUnary(); }
                return ParsePower();
            }

            private LogicalExpression ParsePower()
            {
                LogicalExpression left = ParsePrimary();
                while (Cur.Is("^"))
                {
                    Next();
                    LogicalExpression right;
                    if (Cur.Is("-")) { Next(); right = new UnaryExpression(UnaryExpressionType.Negate, ParsePrimary()); }
                    else right = ParsePrimary();
                    left = new BinaryExpression(BinaryExpressionType.Exponentiation, left, right);
                }
                return left;
            }

            private LogicalExpression ParsePrimary()
            {
                Tok t = Next();
                switch (t.Kind)
                {
                    case TokKind.Num:
                        return t.Value is long ? new ValueExpression((long)t.Value) : new ValueExpression((double)t.Value);
                    case TokKind.Str:
                        return new ValueExpression((string)t.Value);
                    case TokKind.Op:
                        if (t.Is("("))
                        {
                            LogicalExpression inner = ParseExpression();
                            Expect(")");
                            return inner;
                        }
                        break;
                    case TokKind.Id:
                        if (t.Is("True")) return new ValueExpression(true);
                        if (t.Is("False")) return new ValueExpression(false);
                        // Null and Nothing become the same null as Empty. Null therefore does not
                        // spread through arithmetic and comparisons as VBScript's Null does, where
                        // for example Null + 1 is Null.
                        if (t.Is("Empty") || t.Is("Null") || t.Is("Nothing")) return new ValueExpression((object)null);
                        if (Cur.Is("("))
                        {
                            Next();
                            var args = new List<LogicalExpression>();
                            ParseArgs(args);
                            return Call(t.Text, args);
                        }
                        return new Identifier(t.Text);
                }
                throw new FormatException("Expected expression but found " + t);
            }

            /// <summary>VBScript functions NCalc has under another name go to NCalc; the rest to CallFunction.</summary>
            private static LogicalExpression Call(string name, List<LogicalExpression> args)
            {
                string ncalc = null;
                switch (name.ToLowerInvariant())
                {
                    case "abs": ncalc = "Abs"; break;
                    case "int": ncalc = "Floor"; break;
                    case "fix": ncalc = "Truncate"; break;
                    case "sqr": ncalc = "Sqrt"; break;
                    case "sgn": ncalc = "Sign"; break;
                    case "exp": ncalc = "Exp"; break;
                    // iif is mapped to NCalc's if here, though VBScript itself has no IIf function
                    // and reports it as unknown.
                    case "iif": ncalc = "if"; break;
                    case "round":
                        ncalc = "Round"; // half to even, as VBScript's Round
                        if (args.Count == 1) args.Add(new ValueExpression(0));
                        break;
                }
                if (ncalc != null) return new Function(new Identifier(ncalc), new LogicalExpressionList(args));
                return new Function(new Identifier(Prefix + name), new LogicalExpressionList(args));
            }

            private static LogicalExpression Fn(string name, LogicalExpression a, LogicalExpression b)
            {
                return new Function(new Identifier(Prefix + name), new LogicalExpressionList(new List<LogicalExpression> { a, b }));
            }
        }
    }
}
