// Stand-in for Excel's automation object model (the Microsoft.Office.Interop.Excel primary interop assembly:
// Application / ApplicationClass and its Workbooks collection), which cannot be had here: there is no Office and no COM.
// Only the members PingTai calls are served. Workbooks are real .xls/.xlsx files read and written with NPOI;
// printing goes to files (see PrintSpool).
using System;
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>Excel.Application: the running "Excel", holding the open workbooks.</summary>
    public class Application
    {
        private readonly Workbooks _workbooks;

        public Application()
        {
            _workbooks = new Workbooks(this);
            DisplayAlerts = true;
        }

        public Workbooks Workbooks { get { return _workbooks; } }

        /// <summary>The workbook opened or added last (Nothing when none is open).</summary>
        public Workbook ActiveWorkbook { get { return _workbooks.Active; } }

        public Worksheet ActiveSheet
        {
            get { return ActiveWorkbook == null ? null : ActiveWorkbook.ActiveSheet; }
        }

        /// <summary>All cells of the active sheet; Cells(row, column) is one cell (1-based).</summary>
        public Range Cells
        {
            get
            {
                if (ActiveSheet == null) throw new InvalidOperationException("No workbook is open.");
                return ActiveSheet.Cells;
            }
        }

        /// <summary>There is no Excel window; the flag is kept for the callers.</summary>
        public bool Visible { get; set; }

        /// <summary>Excel's prompts (overwrite, save changes) are never shown here; kept for the callers.</summary>
        public bool DisplayAlerts { get; set; }

        /// <summary>Quits: every open workbook is closed without saving.</summary>
        public void Quit()
        {
            _workbooks.Close();
        }
    }

    /// <summary>Excel.ApplicationClass, the creatable class of Application.</summary>
    public class ApplicationClass : Application
    {
    }

    /// <summary>Excel.Workbooks: the open workbooks of an Application.</summary>
    public class Workbooks : IEnumerable
    {
        private readonly Application _app;
        private readonly List<Workbook> _list = new List<Workbook>();

        internal Workbooks(Application app)
        {
            _app = app;
        }

        internal Workbook Active { get { return _list.Count == 0 ? null : _list[_list.Count - 1]; } }

        /// <summary>Opens an existing .xls or .xlsx file; it becomes the active workbook.</summary>
        public Workbook Open(string Filename)
        {
            Workbook wb = Workbook.Load(_app, Filename);
            _list.Add(wb);
            return wb;
        }

        /// <summary>Closes every workbook without saving.</summary>
        public void Close()
        {
            _list.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return _list.GetEnumerator();
        }
    }
}
