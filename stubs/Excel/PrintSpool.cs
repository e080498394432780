// Stand-in for Excel's printing (Workbook.PrintOut / PrintPreview), which cannot be had here: there is no Excel to
// drive a printer or show a preview window. A print writes the workbook, as it stands at that moment, to a file in
// the print folder: $PINGTAI_PRINT_DIR, or PingTaiPrint in the temp folder.
using System;
using System.IO;
using System.Threading;

namespace Microsoft.Office.Interop.Excel
{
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

        /// <summary>One file per call: template name, time, sequence number, "_preview" for a preview.</summary>
        internal static string Print(Workbook wb, bool preview)
        {
            string name = Path.GetFileNameWithoutExtension(wb.Name)
                + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss_fff") + "_" + Interlocked.Increment(ref _count).ToString("0000")
                + (preview ? "_preview" : "") + wb.Extension;
            string path = Path.Combine(Folder, name);
            wb.WriteTo(path);
            return path;
        }
    }
}
