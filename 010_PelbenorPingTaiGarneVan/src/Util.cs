using System;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// The mail client's small helpers, written from their callers: value conversions of data rows, tool-strip
    /// buttons, the SQL pieces of the customer pickers and the icon of an attachment's file type.
    /// </summary>
    public static class Util
    {
        /// <summary>The value as text; null and DBNull give "".</summary>
        public static string ToC(object value)
        {
            return value == null || value is DBNull ? string.Empty : value.ToString();
        }

        /// <summary>The value as a whole number; empty or not a number gives 0.</summary>
        public static int ToInt(object value)
        {
            decimal number;
            return decimal.TryParse(ToC(value).Trim(), out number) ? (int)number : 0;
        }

        /// <summary>The bytes of an image/varbinary value; null for DBNull.</summary>
        public static byte[] ToByteArray(object value)
        {
            return value as byte[];
        }

        /// <summary>
        /// Adds a button (text, item name = command, image key of the strip's ImageList) to the strip, before the
        /// item named insertBefore when there is one, else at the end. Every button kind the callers pass is a
        /// plain ToolStripButton.
        /// </summary>
        public static void AddButton(ToolStrip ts, string text, string name, PelbeNorEnum.PelbeNorStripButton buttonType, string insertBefore, string imageKey)
        {
            var button = new ToolStripButton(text) { Name = name, ImageKey = imageKey, TextImageRelation = TextImageRelation.ImageAboveText };
            int at = string.IsNullOrEmpty(insertBefore) ? -1 : ts.Items.IndexOfKey(insertBefore);
            if (at < 0) ts.Items.Add(button); else ts.Items.Insert(at, button);
        }

        public static void AddSeperator(ToolStrip ts)
        {
            ts.Items.Add(new ToolStripSeparator());
        }

        /// <summary>The numbers in column field of the rows as an SQL list, "3,5,8".</summary>
        public static string GetInSQL(DataRow[] rows, string field)
        {
            return string.Join(",", rows.Select(r => ToInt(r[field]).ToString()).ToArray());
        }

        /// <summary>The conditions of the search fields (ICondition) among the controls joined by AND; " 1=1 " when all are blank.</summary>
        public static string GetWhereCondition(Control.ControlCollection controls)
        {
            var parts = controls.OfType<ICondition>().Select(c => c.GetCondition()).Where(s => !string.IsNullOrEmpty(s)).ToArray();
            return parts.Length == 0 ? " 1=1 " : string.Join(" AND ", parts);
        }

        /// <summary>The icon of the file's type (the system's associated icon; a default one where there is none).</summary>
        public static Icon GetSmallIcon(string fileName)
        {
            try
            {
                return Icon.ExtractAssociatedIcon(fileName) ?? SystemIcons.WinLogo;
            }
            catch (Exception)
            {
                return SystemIcons.WinLogo;
            }
        }
    }
}
