using System;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace FlowCtl
{
	/// <summary>
	/// Desc:子功能点击事件
	/// </summary>
	public delegate void SubFuncClickEventHandler(object sender, SubFuncClickEventArgs e);

	/// <summary>
	/// Raised with the clicked tile as sender; its tag holds the row FMenuID, FTempID, FName when
	/// the tiles came through ShowFlow. Setting bCancel has no further effect here.
	/// </summary>
	public delegate void AEvHeadLabelClickEventHandler(object sender, EventArgs e, ref bool bCancel);

	/// <summary>
	/// Shows the function tiles of one menu group (t_subFunc by FGroupID) and reports clicks on
	/// them; ShowDesinger opens FlowDesinger on the same tiles.
	/// </summary>
	public class FlowShow : UserControl
	{
		private SubFuncCollection m_subFuncs = new SubFuncCollection();

		/// <summary>
		/// The menu group shown; LoadFromDB sets it, ShowFlow reads it.
		/// </summary>
		public int m_MenuID;

		public event SubFuncClickEventHandler SubFuncClickEvent;
		public event AEvHeadLabelClickEventHandler AEvHeadLabelClick;

		/// <summary>
		/// Loads the tiles of the group over the given connection string, which also becomes the
		/// designer's (Util.g_ConnectionString).
		/// </summary>
		public void LoadFromDB(string connectionString, int groupID)
		{
			Util.g_ConnectionString = connectionString;
			m_MenuID = groupID;
			using (SqlConnection conn = new SqlConnection(connectionString))
			{
				conn.Open();
				m_subFuncs = new SubFuncData(conn).Load(groupID);
			}
			this.Invalidate();
		}

		/// <summary>
		/// Shows group m_MenuID over the program's connection, each tile tagged with its menu's
		/// row (FMenuID, FTempID = the template sysmanu opens for that menu, FName) for
		/// AEvHeadLabelClick.
		/// </summary>
		public void ShowFlow()
		{
			LoadFromDB(Pelbenor.PingTai.PelbeNorEnum.g_ConnString, m_MenuID);

			DataTable rows = new DataTable();
			using (SqlConnection conn = new SqlConnection(Util.g_ConnectionString))
			{
				SqlDataAdapter adapter = new SqlDataAdapter("select a.FID,a.FMenuID,isnull(b.FTypeID,0) FTempID,a.FName from t_subFunc a left join sysmanu b on b.FParentID=a.FMenuID where a.FGroupID=@groupid", conn);
				adapter.SelectCommand.Parameters.AddWithValue("@groupid", m_MenuID);
				adapter.Fill(rows);
			}
			foreach (SubFunc subFunc in m_subFuncs)
			{
				foreach (DataRow row in rows.Rows)
				{
					if ((Guid)row["FID"] == subFunc.id)
					{
						subFunc.tag = row;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Opens the designer on the tiles shown; its changes show here when it closes.
		/// </summary>
		public void ShowDesinger()
		{
			using (FlowDesinger desinger = new FlowDesinger(m_MenuID, m_subFuncs))
			{
				desinger.ShowDialog();
			}
			this.Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			m_subFuncs.DrawSubFuncs(e.Graphics);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			SubFunc subFunc = m_subFuncs.PointInSubFunc(new Point(e.X, e.Y));
			this.Cursor = subFunc != null ? subFunc.Cursor : Cursors.Default;
		}

		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			SubFunc subFunc = m_subFuncs.PointInSubFunc(new Point(e.X, e.Y));
			if (subFunc == null) return;

			SubFuncClickEventArgs args = new SubFuncClickEventArgs();
			args.subFunc = subFunc;
			if (SubFuncClickEvent != null)
				SubFuncClickEvent(this, args);

			bool cancel = false;
			if (AEvHeadLabelClick != null)
				AEvHeadLabelClick(subFunc, e, ref cancel);
		}
	}
}
