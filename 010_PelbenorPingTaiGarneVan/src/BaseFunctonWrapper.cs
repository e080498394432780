/*
 * Shortcuts over BaseFunction that supply a fixed OK-only message box style or the table name
 * "DefaultTable", so callers pass only the message or the SQL text.
 */
using System.Windows.Forms;
using System.Data ;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary>
    /// 基础类的包装类 
    /// </summary>
    public static class BaseFunctonWrapper
    {
        public static void ShowMsgBox(string Msg)
        {
            BaseFunction.ShowMsgBox(Msg, Microsoft.VisualBasic.MsgBoxStyle.OkOnly);
        }

        public static DataSet GetDataSet(string sql)
        {
            return BaseFunction.GetDataSet(sql, "DefaultTable");
        }

        public static DataTable GetDataTable(string sql)
        {
            return BaseFunction.GetDataTable(sql, "DefaultTable");
        }
    }
}
