// Stand-in for the MSScriptControl COM class (the Microsoft Script Control hosting VBScript), which cannot be had here.
// It runs the VBScript that BaseFunction's formula functions hand it: Eval of an expression, AddCode of
// "Function Name ... End Function" bodies and Run of such a function. Expressions are evaluated by NCalc
// (NuGet NCalcSync); VbScriptEngine.cs parses the VBScript syntax and runs the statements.
namespace MSScriptControl
{
    public class ScriptControlClass
    {
        private readonly VbScriptEngine _engine;

        public ScriptControlClass()
        {
            _engine = new VbScriptEngine(this);
            AllowUI = true;
        }

        /// <summary>Only "VBScript" is served.</summary>
        public string Language { get; set; }
        public bool UseSafeSubset { get; set; }
        /// <summary>When False, MsgBox in a script raises an error instead of showing a box.</summary>
        public bool AllowUI { get; set; }

        public object Eval(string expression)
        {
            CheckLanguage();
            return _engine.Eval(expression);
        }

        public void AddCode(string code)
        {
            CheckLanguage();
            _engine.AddCode(code);
        }

        public void ExecuteStatement(string statement)
        {
            CheckLanguage();
            _engine.AddCode(statement);
        }

        public object Run(string procedureName, params object[] args)
        {
            CheckLanguage();
            return _engine.Run(procedureName, args ?? new object[0]);
        }

        public void Reset()
        {
            _engine.Reset();
        }

        private void CheckLanguage()
        {
            if (!string.Equals(Language, "VBScript", System.StringComparison.OrdinalIgnoreCase))
                throw new System.NotSupportedException("Script language not served: " + Language);
        }
    }
}
namespace Interop.MSScriptControl
{
    internal static class AssemblyMarker { }
}
