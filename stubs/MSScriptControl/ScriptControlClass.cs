// Stand-in for the MSScriptControl COM class (VBScript engine), which cannot be had here.
namespace MSScriptControl
{
    public class ScriptControlClass
    {
        public string Language { get; set; }
        public bool UseSafeSubset { get; set; }
        public object Eval(string expression) { throw new System.NotImplementedException(); }
        public void AddCode(string code) { }
        public object Run(string procedureName, params object[] args) { throw new System.NotImplementedException(); }
    }
}
namespace Interop.MSScriptControl
{
    internal static class AssemblyMarker { }
}
