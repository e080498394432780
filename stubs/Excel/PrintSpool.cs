// Stand-in for the printing of Excel workbooks and Word documents (PrintOut / PrintPreview), which cannot be had
// here: there is no Excel or Word to drive a printer or show a preview window. A print writes the workbook or
// document, as it stands at that moment, to a file in the print folder: $PINGTAI_PRINT_DIR, or PingTaiPrint in the
// temp folder. Both stand-ins build this file (Word.csproj links it from here).
using System;
using System.IO;
using System.Threading;

internal static class PrintSpool
{
    private static int _count;

    internal static string Folder
    {
        get
        {
            string dir = Environment.GetEnvironmentVariable("PINGTAI_PRINT_DIR");
            if (string.IsNullOrEmpty(dir)) dir = Path.Combine(Path.GetTempPath(), "PingTaiPrint");
            Directory.CreateDirectory(dir);
            return dir;
        }
    }

    /// <summary>One file per call, written by write: template name, time, sequence number, "_preview" for a preview.</summary>
    internal static string Print(string templateName, string extension, bool preview, Action<string> write)
    {
        string name = Path.GetFileNameWithoutExtension(templateName)
            + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss_fff") + "_" + Interlocked.Increment(ref _count).ToString("0000")
            + (preview ? "_preview" : "") + extension;
        string path = Path.Combine(Folder, name);
        write(path);
        return path;
    }
}
