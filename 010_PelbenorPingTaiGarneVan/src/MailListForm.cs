/*
 * Builds a mailbox browser from two database-backed trees: mail accounts, and customers that have
 * an email address. Picking a folder node under either tree fills the header grid, and picking a
 * header row loads, MIME-parses and caches the full message for the display pane. Receive, send
 * and the timed auto-send each queue a runner on one lazily created TaskManager that the form
 * shares. Deleting a message refreshes the list from whichever folder node last filled it, tracked
 * in m_headerNode. The host menu must call ManuClick before any of this can be used, because that
 * call builds the trees and toolbar buttons.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Pelbenor.PingTai.SyroDor;
using Pelbenor.PingTai.PelbeNorPublicEnum;
using Kingthy.Mail;
using System.Text;

namespace Pelbenor.PingTai.GarneVan
{
	public partial class MailListForm : Form
	{
		/// <summary>
		/// Shared by account-folder loads and detail loads; customer-folder loads create their own
		/// MailLoader instead.
		/// </summary>
		MailLoader m_mailLoader = new MailLoader();
		//邮件信息缓存
		Dictionary<int,MailMessage> m_mailCache = new Dictionary<int, MailMessage>();
		
		public MailListForm()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
			
			// The toolbar buttons added later name their images by key, such as "Mail-New.bmp", so
			// the image list must be attached first.
			tsMain.ImageList = imglstMain;
			// Only the user id "admin", compared case-insensitively, can see and use the auto-send
			// checkbox.
			if (PelbeNorEnum.g_UserID.ToLower() == "admin"){
				chkAutoSend.Visible = true;
			}
		}
		
		//菜单调用，显示窗体
		public void ManuClick(int id, ref System.Collections.Hashtable ht)
		{
			// Uses a Hashtable protocol: it acts only when FHKey names this form, reads FrmName
			// and Parent, and reports back through ShowMidiForm = 1.
			if ((string)ht["FHKey"] == "MailListForm")
			{	
				this.Name = (string)ht["FrmName"];
				this.MdiParent = ht["Parent"] as Form;
				InitMailBox();
				InitCust();
				InitButton();
				lvwMailHeader.InitListView();
				this.Show();
				ht["ShowMidiForm"] = 1;
			}
        }
		
		//初始化邮箱
		DataTable m_MailAddrTable = null;
		//任务管理器
		TaskManager m_TaskManager = null;
		private void InitMailBox()
		{
			// The rows are ordered by fid, so root node Name values "0", "1"… follow that order.
			m_MailAddrTable = BaseFunctonWrapper.GetDataTable("select * from GarneVanAdd order by fid");	
			tvMailAddr.Nodes.Clear();
			int rowIndex = 0;
			foreach(DataRow row in m_MailAddrTable.Rows){
				TreeNode node = new MailAddrTreeNode(row);				
				node.ImageIndex = 0;
				node.SelectedImageIndex = 0;
				node.Tag = 0;
				node.Name = rowIndex.ToString();
				node.Checked = true;
				// These child keys must match MailDataTypeEnum member names, because
				// RefreshMailHeader parses node.Name with Enum.Parse.
				node.Nodes.Add("接收","收件箱");
				node.Nodes.Add("已发送","已发件箱");
				node.Nodes.Add("未发送","待发件箱");					
				node.Expand();				
				tvMailAddr.Nodes.Add(node);
				rowIndex++;				
			}
			// Setting SelectedNode fires AfterSelect, but RefreshMailHeader ignores account nodes,
			// so the header grid is not reloaded here.
			if (tvMailAddr.Nodes.Count > 0)
			{
				tvMailAddr.Focus();
				tvMailAddr.Select();
				tvMailAddr.SelectedNode = tvMailAddr.Nodes[0];
			}
		}
		//初始化联系人
		private void InitCust()
		{
			var dt = BaseFunctonWrapper.GetDataTable("select FNo,FHName,FHMail from bscust where FHmail <> '' order by FNo,FHName");
			tvwCust.Nodes.Clear();
			int rowIndex = 0;			
			foreach(DataRow row in dt.Rows){
				var node = new TreeNode(Util.ToC(row["FHName"]));
				node.ImageIndex = 0;
				node.SelectedImageIndex = 0;
				// The row is kept in Tag so tvwCust_AfterSelect can read FHMail from the parent
				// node.
				node.Tag = row;			
				node.Nodes.Add("接收","收件箱");
				node.Nodes.Add("已发送","已发件箱");
				node.Nodes.Add("未发送","待发件箱");					
				node.Expand();				
				tvwCust.Nodes.Add(node);
				rowIndex++;				
			}
		}
		//初始化按钮
		private void InitButton()
		{
			Util.AddButton(tsMain, "新邮件", "newmail", PelbeNorEnum.PelbeNorStripButton.DropNull, String.Empty,"Mail-New.bmp");
			Util.AddButton(tsMain, "收邮件", "sycmail", PelbeNorEnum.PelbeNorStripButton.DropNull, String.Empty,"Mail-Send and Receive.bmp");
			Util.AddButton(tsMain, "发邮件", "sendmail", PelbeNorEnum.PelbeNorStripButton.DropNull, String.Empty,"Mail-Out Box.bmp");			
			Util.AddButton(tsMain, "删除", "delmail", PelbeNorEnum.PelbeNorStripButton.DropNull, String.Empty,"delete.bmp");
			Util.AddButton(tsMain, "邮箱设置", "mailaddr", PelbeNorEnum.PelbeNorStripButton.DropNull, String.Empty,"configure.bmp");
		}
		//邮件列表来源节点
		TreeNode m_headerNode = null;
		//选择邮箱
		void tvMailAddr_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// Selecting an account node leaves m_headerNode on the last folder, so a later delete
			// still refreshes that folder.
			if (!(e.Node is MailAddrTreeNode)) m_headerNode = e.Node;
			RefreshMailHeader(e.Node);
		}
		//刷新邮件list
		private void RefreshMailHeader(TreeNode node)
		{
			if (node is MailAddrTreeNode) return;
			MailAddrTreeNode  parentNode = node.Parent as MailAddrTreeNode;
			// For example, the node "已发送" parses to MailDataTypeEnum.已发送 and loads that folder for
			// the parent account's MailName.
			MailDataTypeEnum mailDataType = (MailDataTypeEnum)Enum.Parse(typeof(MailDataTypeEnum),node.Name);
			var mailData = m_mailLoader.LoadMailByType(parentNode.MailSetting.MailName, mailDataType);
			lvwMailHeader.DataSource = mailData;
		}
		//写新邮件
		public void ShowNewMail(EMailSetting setting){
			this.InitTaskManager();
			var form = new SendMailForm();
			form.MailSetting = setting;
			form.MailTaskManager = m_TaskManager;
			form.Show();
		}
		//发送指定邮件
		public void NewMail(EMailSetting setting,string 收件箱,string 邮件标题,string 邮件正文){
			this.InitTaskManager();
			var form = new SendMailForm();
			form.MailSetting = setting;
			form.MailTaskManager = m_TaskManager;
			form.NewMail(收件箱,邮件标题,邮件正文);
			form.Show();
		}
		//邮箱管理
		void tsMain_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{
			try{
				if (e.ClickedItem.Name == "sycmail"){
					DoRecvMail();				
				}else if (e.ClickedItem.Name == "sendmail"){
					DoSendMail();
				}else if (e.ClickedItem.Name == "delmail"){
					this.DoDeleteMail();
				}else if (e.ClickedItem.Name == "newmail"){	
					// This resolves to the account of the selected node, whether an account or one
					// of its folders is selected. With nothing selected the click does nothing.
					var mailTreeNode = GetCurrentMailAddreeNode();
					if (mailTreeNode != null) this.ShowNewMail(mailTreeNode.MailSetting);
				}else if ( e.ClickedItem.Name == "mailaddr"){
					this.DoShowMailAddr();
				}
			}catch(Exception ex){
				// Any exception from these actions is reported as its stack trace only.
				BaseFunctonWrapper.ShowMsgBox(ex.StackTrace);
			}	
		}
		//查看邮箱设置
		private void DoShowMailAddr()
		{
			// Without right 1123_001 the settings form is not opened.
			if (!BaseFunction.CheckRight("1123_001", false)){
					return;
			}					
			var ht = new Hashtable();									
			var form = new Pelbenor.PingTai.SyroDor.ClsPub();
			form.ShowFrom(null, true, "",1123, ht);				
			// The tree is rebuilt after the settings form so that edited or added accounts appear.
			InitMailBox();
		}
		
		//删除选择的邮件
		private void DoDeleteMail()
		{
			var dataRow = GetSelectMailRow();
			if (dataRow != null){
				var key = Util.ToInt(dataRow["FID"]);
				// Three statements run as one batch to remove the body, header row and attachments
				// that share the FID.
				var sql = "delete from t_MailBody where FID = {0}\n delete from t_RecvMail_Data where FID = {0} \n delete from t_MailAttachment where FID = {0} ";
 				sql = string.Format(sql,key);
 				BaseFunction.ExecNoReturn(sql);
 				// This reloads the list the row came from. For a customer folder that means
 				// re-running its handler, and with no tracked node it falls back to the selected
 				// account node.
 				if (m_headerNode != null && m_headerNode.TreeView == tvwCust)
 					tvwCust_AfterSelect(tvwCust, new TreeViewEventArgs(m_headerNode));
 				else if (m_headerNode != null && m_headerNode.TreeView == tvMailAddr)
 					RefreshMailHeader(m_headerNode);
 				else
 					RefreshMailHeader(tvMailAddr.SelectedNode);	
			}
		}
		//获取选择的邮件
		private DataRow GetSelectMailRow()
		{
			// Only the first selected row counts, because a delete removes one mail per click.
			if (lvwMailHeader.SelectedRows.Count > 0){
				var dataRowView = lvwMailHeader.SelectedRows[0].DataBoundItem as DataRowView;
				if (dataRowView != null){
					return dataRowView.Row;
				}
			}			
			return null;
		}
		
		//接收邮件
		private void DoRecvMail()
		{
			InitTaskManager();			
			var mailAddrNode = GetCurrentMailAddreeNode();			
			if (mailAddrNode != null){
				var runner = new RecvMailRunner();
				runner.MailSetting = mailAddrNode.MailSetting;
				m_TaskManager.AddTask(runner);
				m_TaskManager.StartTask(true,this);
			}
		}
		//发送邮件
		private void DoSendMail()
		{
			InitTaskManager();
			var mailAddrNode = GetCurrentMailAddreeNode();			
			if (mailAddrNode != null){
				var runner = new SendMailRunner();
				runner.MailSetting = mailAddrNode.MailSetting;
				m_TaskManager.AddTask(runner);
				m_TaskManager.StartTask(true,this);
				// Sending also opens the task window right away, while receiving only flags the
				// view button when it completes.
				m_TaskManager.ShowTaskForm();
			}
		}
		//初始化任务
		private void InitTaskManager()
		{
			// The manager is created once, so the completion handler is attached only once and the
			// view button becomes usable from then on.
			if (m_TaskManager == null){
				m_TaskManager = new TaskManager();
				m_TaskManager.Worker.RunWorkerCompleted += Worker_RunWorkerCompleted;
				btnViewTask.Enabled = true;
			}
		}
		//任务完成后提示查看信息
		void Worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			// Blue marks unread task results until btnViewTask_Click resets it to black.
			btnViewTask.ForeColor = Color.Blue;
		}
		//获取当前邮箱配置
		private MailAddrTreeNode GetCurrentMailAddreeNode()
		{
			if (tvMailAddr.SelectedNode != null){
				// Either an account node or a folder's parent account node is returned, and the
				// `as` cast returns null for anything else.
				return (tvMailAddr.SelectedNode is MailAddrTreeNode?tvMailAddr.SelectedNode:tvMailAddr.SelectedNode.Parent) as MailAddrTreeNode;				
			}
			return null;
		}
		//查看任务信息
		void btnViewTask_Click(object sender, EventArgs e)
		{
			// The button is enabled only after InitTaskManager runs, so m_TaskManager is set when
			// this runs.
			m_TaskManager.ShowTaskForm();
			btnViewTask.ForeColor = Color.Black;
		}
		//选择变化，显示邮件信息
		void lvwMailHeader_SelectionChanged(object sender, EventArgs e)
		{
			if (lvwMailHeader.SelectedRows != null && lvwMailHeader.SelectedRows.Count >0){
				var dr = lvwMailHeader.SelectedRows[0].DataBoundItem as DataRowView;
				if (dr != null){
					var row = dr.Row;
					var key = Util.ToInt(row["FID"]);
					MailMessage mailMsg = null;
					// Each FID is fetched and parsed at most once per form. A missing detail is
					// cached as null, so the message box appears only on the first selection.
					if (!m_mailCache.ContainsKey(key)){
						var dataTable = m_mailLoader.LoadMailDataByID(key);
						if (dataTable.Rows.Count >0){
							var file = (byte[])dataTable.Rows[0]["FFile"];
							// The stored FFile bytes are parsed as a MIME message using ASCII
							// encoding.
							mailMsg = Kingthy.Mail.Mime.MimeParser.Parse(file, Encoding.ASCII);
							m_mailCache[key] = mailMsg;
						}else{
							m_mailCache[key] = mailMsg;
							BaseFunctonWrapper.ShowMsgBox("邮件详细信息丢失.");
						}
					}else{
						mailMsg = m_mailCache[key];
					}
					
					mailDisplayer1.MailMessage = mailMsg;
				}
			}
		}
		//选择联系人
		void tvwCust_AfterSelect(object sender, TreeViewEventArgs e)
		{
			// Customer root nodes have no folder meaning, so only child folders load headers.
			if (e.Node.Parent == null) return;
			m_headerNode = e.Node;
			var parentData = e.Node.Parent.Tag as DataRow;
			var strMailAddress = Util.ToC(parentData["FHMail"]);
			// Received mail is matched by sender address, while sent and pending mail are matched
			// by recipient address.
			if (e.Node.Name == "接收"){
				var loader = new MailLoader();
				var dataTable = loader.LoadMailByFrom(strMailAddress,MailDataTypeEnum.接收);
				this.lvwMailHeader.DataSource = dataTable;
			}else if (e.Node.Name == "已发送"){
				var loader = new MailLoader();
				var dataTable = loader.LoadMailByTo(strMailAddress,MailDataTypeEnum.已发送);
				this.lvwMailHeader.DataSource = dataTable;
			}else if (e.Node.Name == "未发送"){
				var loader = new MailLoader();
				var dataTable = loader.LoadMailByTo(strMailAddress,MailDataTypeEnum.未发送);
				this.lvwMailHeader.DataSource = dataTable;
			}
		}
		void chkAutoSend_CheckedChanged(object sender, EventArgs e)
		{
			// The designer sets the timer interval to 300000 ms, so auto-send runs every five
			// minutes while checked.
			if (chkAutoSend.Checked){
				tmr_Send.Enabled = true;
			}else{
				tmr_Send.Enabled = false;
			}
		}
		void tmr_Send_Tick(object sender, EventArgs e)
		{
			this.InitTaskManager();
			// A new run is queued only when the queue is empty, so ticks do not pile up runs
			// behind a slow one.
			if (m_TaskManager.m_taskQueue.Count == 0){
				var mailTreeNode = GetCurrentMailAddreeNode();
				if (mailTreeNode != null){
					var runner = new AutoSendMailRunner();
					runner.MailSetting = mailTreeNode.MailSetting;
					m_TaskManager.AddTask(runner);
					m_TaskManager.StartTask(false,this);
				}
			}
		}
	}
}
