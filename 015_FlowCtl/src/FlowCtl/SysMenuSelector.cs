using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace FlowCtl
{
	/// <summary>
	/// Property-grid editor of SubFunc.MenuID: lists the menus SubFuncData.LoadMenu reads (leaf
	/// groups of TGroup type -100) and gives back the FID of the one chosen. Closing the list
	/// without a choice keeps the old value.
	/// </summary>
	public class SysMenuSelector : UITypeEditor
	{
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			if (context != null && context.Instance != null && provider != null)
			{
				DataTable menus;
				using (SqlConnection conn = new SqlConnection(Util.g_ConnectionString))
				{
					conn.Open();
					menus = new SubFuncData(conn).LoadMenu().Tables[0];
				}

				using (Form dlg = new Form())
				{
					DataGridView list = new DataGridView();
					list.Dock = DockStyle.Fill;
					list.ReadOnly = true;
					list.AllowUserToAddRows = false;
					list.MultiSelect = false;
					list.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
					list.DataSource = menus;

					Button ok = new Button();
					ok.Text = "确定";
					ok.DialogResult = DialogResult.OK;
					ok.Dock = DockStyle.Bottom;
					Button cancel = new Button();
					cancel.Text = "取消";
					cancel.DialogResult = DialogResult.Cancel;
					cancel.Dock = DockStyle.Bottom;

					dlg.Text = "选择菜单";
					dlg.StartPosition = FormStartPosition.CenterParent;
					dlg.Controls.Add(list);
					dlg.Controls.Add(ok);
					dlg.Controls.Add(cancel);
					dlg.AcceptButton = ok;
					dlg.CancelButton = cancel;

					IWindowsFormsEditorService edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
					DialogResult result = edSvc != null ? edSvc.ShowDialog(dlg) : dlg.ShowDialog();

					if (result == DialogResult.OK && list.CurrentRow != null)
						return Convert.ToInt32(((DataRowView)list.CurrentRow.DataBoundItem)["FID"]);
				}
			}
			return value;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			// Modal only when there is an instance, matching the check EditValue makes before it
			// opens the list.
			if (context != null && context.Instance != null)
				return UITypeEditorEditStyle.Modal;
			return base.GetEditStyle(context);
		}
	}
}
