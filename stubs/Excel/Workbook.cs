// Stand-in for Excel's Workbook and Worksheet automation objects (Microsoft.Office.Interop.Excel), which cannot be
// had here. A Workbook is a real .xls (HSSF) or .xlsx (XSSF) workbook held by NPOI.
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    public class Workbook
    {
        private readonly Application _app;
        private readonly Dictionary<int, Worksheet> _sheets = new Dictionary<int, Worksheet>();
        private readonly Dictionary<string, ICellStyle> _formatStyles = new Dictionary<string, ICellStyle>();

        private Workbook(Application app, IWorkbook book, string fullName)
        {
            _app = app;
            Book = book;
            FullName = fullName;
        }

        internal IWorkbook Book { get; private set; }

        /// <summary>The file the workbook was opened from or last saved to.</summary>
        public string FullName { get; private set; }

        /// <summary>The file name without its folder (the folder may be written with backslashes).</summary>
        public string Name { get { return Path.GetFileName(FullName.Replace('\\', '/')); } }

        internal static Workbook Load(Application app, string fileName)
        {
            if (!File.Exists(fileName))
                throw new FileNotFoundException("Excel cannot find the file '" + fileName + "'.", fileName);
            IWorkbook book;
            // The file is read whole and released, so the caller may write it again.
            using (var ms = new MemoryStream(File.ReadAllBytes(fileName)))
                book = WorkbookFactory.Create(ms);
            return new Workbook(app, book, fileName);
        }

        public Worksheet ActiveSheet
        {
            get
            {
                if (Book.NumberOfSheets == 0) Book.CreateSheet("Sheet1");
                return SheetAt(Book.ActiveSheetIndex);
            }
        }

        internal Worksheet SheetAt(int index)
        {
            Worksheet ws;
            if (!_sheets.TryGetValue(index, out ws))
            {
                ws = new Worksheet(this, Book.GetSheetAt(index));
                _sheets[index] = ws;
            }
            return ws;
        }

        /// <summary>
        /// Saves to Filename in the workbook's own format (.xls stays BIFF8, .xlsx stays OOXML), as Excel's SaveAs
        /// does when no FileFormat is given. An existing file is replaced.
        /// </summary>
        public void SaveAs(object Filename)
        {
            string name = Convert.ToString(Filename);
            WriteTo(name);
            FullName = name;
        }

        /// <summary>
        /// Saves as SaveAs(Filename) does, except that xlText writes the active sheet's shown cell texts, one line a
        /// row with tabs between the cells, in the system's code page.
        /// </summary>
        public void SaveAs(object Filename, object FileFormat)
        {
            if (!Equals(FileFormat, XlFileFormat.xlText))
            {
                SaveAs(Filename);
                return;
            }
            var text = new System.Text.StringBuilder();
            var formatter = new DataFormatter();
            ISheet sheet = ActiveSheet.Sheet;
            for (int r = 0; r <= sheet.LastRowNum; r++)
            {
                IRow row = sheet.GetRow(r);
                var cells = new List<string>();
                for (int c = 0; row != null && c < row.LastCellNum; c++)
                    cells.Add(formatter.FormatCellValue(row.GetCell(c)));
                text.Append(string.Join("\t", cells)).Append("\r\n");
            }
            File.WriteAllText(Convert.ToString(Filename), text.ToString(), System.Text.Encoding.Default);
        }

        /// <summary>Prints the workbook as it stands now (see PrintSpool).</summary>
        public void PrintOut()
        {
            PrintSpool.Print(Name, Extension, false, WriteTo);
        }

        /// <summary>Shows the print preview (see PrintSpool).</summary>
        public void PrintPreview()
        {
            PrintSpool.Print(Name, Extension, true, WriteTo);
        }

        internal string Extension { get { return Book is XSSFWorkbook ? ".xlsx" : ".xls"; } }

        internal void WriteTo(string fileName)
        {
            // Excel recalculates formulas that read the filled cells; the file asks for the same on opening.
            for (int i = 0; i < Book.NumberOfSheets; i++)
                Book.GetSheetAt(i).ForceFormulaRecalculation = true;
            using (var ms = new MemoryStream())
            {
                Book.Write(ms, true);
                File.WriteAllBytes(fileName, ms.ToArray());
            }
        }

        /// <summary>A copy of a cell style with another number format, made once per style and format.</summary>
        internal ICellStyle StyleWithFormat(ICellStyle baseStyle, string format)
        {
            string key = baseStyle.Index + "\u0001" + format;
            ICellStyle style;
            if (!_formatStyles.TryGetValue(key, out style))
            {
                style = Book.CreateCellStyle();
                style.CloneStyleFrom(baseStyle);
                style.DataFormat = Book.CreateDataFormat().GetFormat(format);
                _formatStyles[key] = style;
            }
            return style;
        }
    }

    public class Worksheet
    {
        private readonly Workbook _book;

        internal Worksheet(Workbook book, ISheet sheet)
        {
            _book = book;
            Sheet = sheet;
        }

        internal ISheet Sheet { get; private set; }
        internal Workbook Book { get { return _book; } }

        internal int MaxRow { get { return _book.Book.SpreadsheetVersion.LastRowIndex; } }
        internal int MaxColumn { get { return _book.Book.SpreadsheetVersion.LastColumnIndex; } }

        /// <summary>Every cell of the sheet.</summary>
        public Range Cells { get { return new Range(this, 0, 0, MaxRow, MaxColumn, RangeKind.Cells); } }

        /// <summary>Every row of the sheet; Rows(n) is row n (1-based).</summary>
        public Range Rows { get { return new Range(this, 0, 0, MaxRow, MaxColumn, RangeKind.Rows); } }

        /// <summary>The block from the first to the last row and column that hold a cell.</summary>
        public Range UsedRange
        {
            get
            {
                int firstRow = -1, lastRow = -1, firstCol = int.MaxValue, lastCol = -1;
                for (int r = Sheet.FirstRowNum; r <= Sheet.LastRowNum; r++)
                {
                    IRow row = Sheet.GetRow(r);
                    if (row == null || row.FirstCellNum < 0) continue;
                    if (firstRow < 0) firstRow = r;
                    lastRow = r;
                    firstCol = Math.Min(firstCol, row.FirstCellNum);
                    lastCol = Math.Max(lastCol, row.LastCellNum - 1);
                }
                if (firstRow < 0) return new Range(this, 0, 0, 0, 0, RangeKind.Cells);
                return new Range(this, firstRow, firstCol, lastRow, lastCol, RangeKind.Cells);
            }
        }
    }

    public enum XlFileFormat
    {
        xlText = -4158
    }
}
