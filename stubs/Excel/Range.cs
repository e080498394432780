// Stand-in for Excel's Range automation object (Microsoft.Office.Interop.Excel.Range), which cannot be had here.
// A Range is a block of cells of an NPOI sheet; reading and writing a cell works on the real workbook.
using System;
using System.Globalization;
using NPOI.SS.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    internal enum RangeKind
    {
        Cells,
        Rows,
        Columns
    }

    /// <summary>
    /// Rows and columns are 0-based inside, 1-based to callers as in Excel. The default member Item(row[, column])
    /// gives one cell (or, on a Rows/Columns range, one row or column); assigning to it sets the cell's value,
    /// so Cells(2, 3) = "x" works as in Excel.
    /// </summary>
    public class Range
    {
        private readonly Worksheet _ws;
        private readonly int _r0, _c0, _r1, _c1;
        private readonly RangeKind _kind;

        internal Range(Worksheet ws, int r0, int c0, int r1, int c1, RangeKind kind)
        {
            _ws = ws;
            _r0 = r0;
            _c0 = c0;
            _r1 = r1;
            _c1 = c1;
            _kind = kind;
        }

        /// <summary>Item(n): the n-th row of a Rows range, the n-th column of a Columns range, else the n-th cell
        /// counted along the rows.</summary>
        public object this[object RowIndex]
        {
            get { return ItemRange(RowIndex); }
            set { ItemRange(RowIndex).Value = value; }
        }

        /// <summary>Item(row, column): one cell, counted from the range's top left cell.</summary>
        public object this[object RowIndex, object ColumnIndex]
        {
            get { return CellRange(RowIndex, ColumnIndex); }
            set { CellRange(RowIndex, ColumnIndex).Value = value; }
        }

        private Range CellRange(object rowIndex, object columnIndex)
        {
            int r = _r0 + Convert.ToInt32(rowIndex) - 1;
            int c = _c0 + Convert.ToInt32(columnIndex) - 1;
            return new Range(_ws, r, c, r, c, RangeKind.Cells);
        }

        private Range ItemRange(object index)
        {
            int n = Convert.ToInt32(index) - 1;
            switch (_kind)
            {
                case RangeKind.Rows:
                    return new Range(_ws, _r0 + n, _c0, _r0 + n, _c1, RangeKind.Cells);
                case RangeKind.Columns:
                    return new Range(_ws, _r0, _c0 + n, _r1, _c0 + n, RangeKind.Cells);
                default:
                    int width = _c1 - _c0 + 1;
                    int r = _r0 + n / width, c = _c0 + n % width;
                    return new Range(_ws, r, c, r, c, RangeKind.Cells);
            }
        }

        public Range Rows { get { return new Range(_ws, _r0, _c0, _r1, _c1, RangeKind.Rows); } }

        public Range Columns { get { return new Range(_ws, _r0, _c0, _r1, _c1, RangeKind.Columns); } }

        /// <summary>Rows in a Rows range, columns in a Columns range, else cells.</summary>
        public int Count
        {
            get
            {
                int rows = _r1 - _r0 + 1, cols = _c1 - _c0 + 1;
                switch (_kind)
                {
                    case RangeKind.Rows: return rows;
                    case RangeKind.Columns: return cols;
                    default: return checked(rows * cols);
                }
            }
        }

        /// <summary>
        /// The value of the top left cell: Nothing for an empty cell, a Double for a number, a Date for a number
        /// in a date format, a String, a Boolean; a formula gives its last result. Setting it sets every cell.
        /// </summary>
        public object Value
        {
            get { return ReadCell(_r0, _c0); }
            set
            {
                object v = value is Range ? ((Range)value).Value : value;
                for (int r = _r0; r <= _r1; r++)
                    for (int c = _c0; c <= _c1; c++)
                        WriteCell(r, c, v);
            }
        }

        /// <summary>The number format of the cells (an Excel format code, stored as given).</summary>
        public object NumberFormatLocal
        {
            get
            {
                ICell cell = GetCell(_r0, _c0, false);
                return cell == null ? "General" : cell.CellStyle.GetDataFormatString();
            }
            set
            {
                string format = Convert.ToString(value);
                for (int r = _r0; r <= _r1; r++)
                    for (int c = _c0; c <= _c1; c++)
                    {
                        ICell cell = GetCell(r, c, true);
                        cell.CellStyle = _ws.Book.StyleWithFormat(cell.CellStyle, format);
                    }
            }
        }

        /// <summary>
        /// Inserts as many whole rows as this range holds above its first row; the rows below move down and the new
        /// rows take the format of the row above, as Excel's default insert does.
        /// </summary>
        public object Insert()
        {
            if (_c0 != 0 || _c1 != _ws.MaxColumn)
                throw new NotSupportedException("Only whole rows can be inserted.");
            ISheet sheet = _ws.Sheet;
            int n = _r1 - _r0 + 1;
            if (_r0 <= sheet.LastRowNum)
                sheet.ShiftRows(_r0, sheet.LastRowNum, n, true, false);
            IRow above = _r0 > 0 ? sheet.GetRow(_r0 - 1) : null;
            if (above != null)
            {
                for (int r = _r0; r < _r0 + n; r++)
                {
                    IRow row = sheet.GetRow(r) ?? sheet.CreateRow(r);
                    row.Height = above.Height;
                    if (above.RowStyle != null) row.RowStyle = above.RowStyle;
                    foreach (ICell src in above.Cells)
                    {
                        ICell cell = row.GetCell(src.ColumnIndex) ?? row.CreateCell(src.ColumnIndex);
                        cell.CellStyle = src.CellStyle;
                    }
                }
            }
            return true;
        }

        private ICell GetCell(int r, int c, bool create)
        {
            IRow row = _ws.Sheet.GetRow(r);
            if (row == null)
            {
                if (!create) return null;
                row = _ws.Sheet.CreateRow(r);
            }
            ICell cell = row.GetCell(c);
            if (cell == null && create) cell = row.CreateCell(c);
            return cell;
        }

        private object ReadCell(int r, int c)
        {
            ICell cell = GetCell(r, c, false);
            if (cell == null) return null;
            CellType type = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
            switch (type)
            {
                case CellType.Numeric:
                    if (DateUtil.IsCellDateFormatted(cell)) return cell.DateCellValue;
                    return cell.NumericCellValue;
                case CellType.String:
                    return cell.StringCellValue;
                case CellType.Boolean:
                    return cell.BooleanCellValue;
                case CellType.Error:
                    return (int)cell.ErrorCellValue;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Writes one cell as Excel takes a value from automation: text that reads as a number becomes a number,
        /// text like 2024-03-05 a date, text starting with "=" a formula; Nothing or "" empties the cell. The cell
        /// keeps its format (a date in a cell without a date format gets yyyy-mm-dd).
        /// </summary>
        private void WriteCell(int r, int c, object v)
        {
            ICell cell = GetCell(r, c, true);
            if (cell.CellType == CellType.Formula)
            {
                // A value replaces the formula (NPOI would only change the formula's cached result).
                ICellStyle style = cell.CellStyle;
                cell.Row.RemoveCell(cell);
                cell = cell.Row.CreateCell(c);
                cell.CellStyle = style;
            }
            if (v == null || v is DBNull)
            {
                cell.SetBlank();
                return;
            }
            if (v is bool)
            {
                cell.SetCellValue((bool)v);
                return;
            }
            if (v is DateTime)
            {
                DateTime d = (DateTime)v;
                cell.SetCellValue(d);
                if (!DateUtil.IsCellDateFormatted(cell))
                    cell.CellStyle = _ws.Book.StyleWithFormat(cell.CellStyle, d.TimeOfDay == TimeSpan.Zero ? "yyyy-mm-dd" : "yyyy-mm-dd hh:mm:ss");
                return;
            }
            if (v is byte || v is sbyte || v is short || v is ushort || v is int || v is uint || v is long
                || v is ulong || v is float || v is double || v is decimal)
            {
                cell.SetCellValue(Convert.ToDouble(v, CultureInfo.InvariantCulture));
                return;
            }
            string s = Convert.ToString(v, CultureInfo.CurrentCulture);
            if (s.Length == 0)
            {
                cell.SetBlank();
                return;
            }
            if (s.Length > 1 && s[0] == '=')
            {
                try
                {
                    cell.SetCellFormula(s.Substring(1));
                    return;
                }
                catch (Exception)
                {
                    // Not a formula NPOI can parse: kept as text.
                }
            }
            double number;
            if (s.Trim().Length > 0
                && double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out number)
                && !double.IsNaN(number) && !double.IsInfinity(number))
            {
                cell.SetCellValue(number);
                return;
            }
            DateTime date;
            if (DateTime.TryParseExact(s.Trim(), DateTexts, CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
            {
                WriteCell(r, c, date);
                return;
            }
            cell.SetCellValue(s);
        }

        // Date texts Excel reads as dates whatever the user's language.
        private static readonly string[] DateTexts =
        {
            "yyyy-M-d", "yyyy-M-d H:mm", "yyyy-M-d H:mm:ss", "yyyy/M/d", "yyyy/M/d H:mm", "yyyy/M/d H:mm:ss"
        };
    }
}
