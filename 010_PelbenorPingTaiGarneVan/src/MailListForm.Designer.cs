namespace Pelbenor.PingTai.GarneVan
{
	partial class MailListForm
	{
		/// <summary>
		/// Designer variable used to keep track of non-visual components.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.SplitContainer splitContainer1;
		/// <summary>
		/// Disposes resources used by the form.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		private System.Windows.Forms.SplitContainer splitContainer2;
		private Pelbenor.PingTai.GarneVan.MailDisplayer mailDisplayer1;
		private CaptionTextBox captionTextBox1;
		private System.Windows.Forms.ImageList imglstMain;
		private System.Windows.Forms.ToolStrip tsMain;
		private Pelbenor.PingTai.GarneVan.MailHeaderListView lvwMailHeader;
		private System.Windows.Forms.Button btnViewTask;
		private System.Windows.Forms.TabControl tabMain;
		private System.Windows.Forms.TabPage tabMail;
		private System.Windows.Forms.TreeView tvMailAddr;
		private System.Windows.Forms.TabPage tabCust;
		private System.Windows.Forms.TreeView tvwCust;
		private System.Windows.Forms.CheckBox chkAutoSend;
		private System.Windows.Forms.Timer tmr_Send;
		
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MailListForm));
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.tabMain = new System.Windows.Forms.TabControl();
			this.tabMail = new System.Windows.Forms.TabPage();
			this.tvMailAddr = new System.Windows.Forms.TreeView();
			this.tabCust = new System.Windows.Forms.TabPage();
			this.tvwCust = new System.Windows.Forms.TreeView();
			this.btnViewTask = new System.Windows.Forms.Button();
			this.splitContainer2 = new System.Windows.Forms.SplitContainer();
			this.imglstMain = new System.Windows.Forms.ImageList(this.components);
			this.tsMain = new System.Windows.Forms.ToolStrip();
			this.chkAutoSend = new System.Windows.Forms.CheckBox();
			this.tmr_Send = new System.Windows.Forms.Timer(this.components);
			this.lvwMailHeader = new Pelbenor.PingTai.GarneVan.MailHeaderListView();
			this.captionTextBox1 = new CaptionTextBox();
			this.mailDisplayer1 = new Pelbenor.PingTai.GarneVan.MailDisplayer();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.tabMain.SuspendLayout();
			this.tabMail.SuspendLayout();
			this.tabCust.SuspendLayout();
			this.splitContainer2.Panel1.SuspendLayout();
			this.splitContainer2.Panel2.SuspendLayout();
			this.splitContainer2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.lvwMailHeader)).BeginInit();
			this.SuspendLayout();
			//
			// splitContainer1
			//
			this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer1.Location = new System.Drawing.Point(0, 25);
			this.splitContainer1.Name = "splitContainer1";
			//
			// splitContainer1.Panel1
			//
			this.splitContainer1.Panel1.Controls.Add(this.tabMain);
			this.splitContainer1.Panel1.Controls.Add(this.btnViewTask);
			//
			// splitContainer1.Panel2
			//
			this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
			this.splitContainer1.Size = new System.Drawing.Size(793, 456);
			this.splitContainer1.SplitterDistance = 135;
			this.splitContainer1.TabIndex = 0;
			//
			// tabMain
			//
			this.tabMain.Controls.Add(this.tabMail);
			this.tabMain.Controls.Add(this.tabCust);
			this.tabMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabMain.Location = new System.Drawing.Point(0, 0);
			this.tabMain.Name = "tabMain";
			this.tabMain.SelectedIndex = 0;
			this.tabMain.Size = new System.Drawing.Size(135, 433);
			this.tabMain.TabIndex = 3;
			//
			// tabMail
			//
			this.tabMail.Controls.Add(this.tvMailAddr);
			this.tabMail.Location = new System.Drawing.Point(4, 22);
			this.tabMail.Name = "tabMail";
			this.tabMail.Padding = new System.Windows.Forms.Padding(3);
			this.tabMail.Size = new System.Drawing.Size(127, 407);
			this.tabMail.TabIndex = 0;
			this.tabMail.Text = "邮箱";
			this.tabMail.UseVisualStyleBackColor = true;
			//
			// tvMailAddr
			//
			this.tvMailAddr.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tvMailAddr.Location = new System.Drawing.Point(3, 3);
			this.tvMailAddr.Name = "tvMailAddr";
			this.tvMailAddr.Size = new System.Drawing.Size(121, 401);
			this.tvMailAddr.TabIndex = 2;
			this.tvMailAddr.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvMailAddr_AfterSelect);
			//
			// tabCust
			//
			this.tabCust.Controls.Add(this.tvwCust);
			this.tabCust.Location = new System.Drawing.Point(4, 22);
			this.tabCust.Name = "tabCust";
			this.tabCust.Padding = new System.Windows.Forms.Padding(3);
			this.tabCust.Size = new System.Drawing.Size(127, 407);
			this.tabCust.TabIndex = 1;
			this.tabCust.Text = "客户";
			this.tabCust.UseVisualStyleBackColor = true;
			//
			// tvwCust
			//
			this.tvwCust.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tvwCust.Location = new System.Drawing.Point(3, 3);
			this.tvwCust.Name = "tvwCust";
			this.tvwCust.Size = new System.Drawing.Size(121, 401);
			this.tvwCust.TabIndex = 3;
			this.tvwCust.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvwCust_AfterSelect);
			//
			// btnViewTask
			//
			this.btnViewTask.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.btnViewTask.Enabled = false;
			this.btnViewTask.Location = new System.Drawing.Point(0, 433);
			this.btnViewTask.Name = "btnViewTask";
			this.btnViewTask.Size = new System.Drawing.Size(135, 23);
			this.btnViewTask.TabIndex = 2;
			this.btnViewTask.Text = "查看信息";
			this.btnViewTask.UseVisualStyleBackColor = true;
			this.btnViewTask.Click += new System.EventHandler(this.btnViewTask_Click);
			//
			// splitContainer2
			//
			this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer2.Location = new System.Drawing.Point(0, 0);
			this.splitContainer2.Name = "splitContainer2";
			//
			// splitContainer2.Panel1
			//
			this.splitContainer2.Panel1.Controls.Add(this.lvwMailHeader);
			this.splitContainer2.Panel1.Controls.Add(this.captionTextBox1);
			//
			// splitContainer2.Panel2
			//
			this.splitContainer2.Panel2.Controls.Add(this.mailDisplayer1);
			this.splitContainer2.Size = new System.Drawing.Size(654, 456);
			this.splitContainer2.SplitterDistance = 137;
			this.splitContainer2.TabIndex = 0;
			//
			// imglstMain
			//
			this.imglstMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imglstMain.ImageStream")));
			this.imglstMain.TransparentColor = System.Drawing.Color.Fuchsia;
			this.imglstMain.Images.SetKeyName(0, "Mail-New.bmp");
			this.imglstMain.Images.SetKeyName(1, "Mail-Send and Receive.bmp");
			this.imglstMain.Images.SetKeyName(2, "delete.bmp");
			this.imglstMain.Images.SetKeyName(3, "Mail-Out Box.bmp");
			this.imglstMain.Images.SetKeyName(4, "configure.bmp");
			//
			// tsMain
			//
			this.tsMain.Location = new System.Drawing.Point(0, 0);
			this.tsMain.Name = "tsMain";
			this.tsMain.Size = new System.Drawing.Size(793, 25);
			this.tsMain.TabIndex = 4;
			this.tsMain.Text = "toolStrip1";
			this.tsMain.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.tsMain_ItemClicked);
			//
			// chkAutoSend
			//
			this.chkAutoSend.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.chkAutoSend.AutoSize = true;
			this.chkAutoSend.Location = new System.Drawing.Point(685, 9);
			this.chkAutoSend.Name = "chkAutoSend";
			this.chkAutoSend.Size = new System.Drawing.Size(96, 16);
			this.chkAutoSend.TabIndex = 5;
			this.chkAutoSend.Text = "自动发送邮件";
			this.chkAutoSend.UseVisualStyleBackColor = true;
			this.chkAutoSend.Visible = false;
			this.chkAutoSend.CheckedChanged += new System.EventHandler(this.chkAutoSend_CheckedChanged);
			//
			// tmr_Send
			//
			this.tmr_Send.Interval = 300000;
			this.tmr_Send.Tick += new System.EventHandler(this.tmr_Send_Tick);
			//
			// lvwMailHeader
			//
			this.lvwMailHeader.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.lvwMailHeader.BackgroundColor = System.Drawing.Color.WhiteSmoke;
			this.lvwMailHeader.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.lvwMailHeader.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvwMailHeader.Location = new System.Drawing.Point(0, 21);
			this.lvwMailHeader.Name = "lvwMailHeader";
			this.lvwMailHeader.RowTemplate.Height = 23;
			this.lvwMailHeader.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.lvwMailHeader.Size = new System.Drawing.Size(137, 435);
			this.lvwMailHeader.TabIndex = 2;
			this.lvwMailHeader.SelectionChanged += new System.EventHandler(this.lvwMailHeader_SelectionChanged);
			//
			// captionTextBox1
			//
			this.captionTextBox1._ConditionType = Pelbenor.PingTai.PelbeNorPublicEnum.ConditionTypeEnum.Equal;
			this.captionTextBox1._FieldName = null;
			this.captionTextBox1.Caption = "检索:";
			this.captionTextBox1.Dock = System.Windows.Forms.DockStyle.Top;
			this.captionTextBox1.LabelWidth = 41;
			this.captionTextBox1.Location = new System.Drawing.Point(0, 0);
			this.captionTextBox1.Name = "captionTextBox1";
			this.captionTextBox1.Size = new System.Drawing.Size(137, 21);
			this.captionTextBox1.TabIndex = 1;
			this.captionTextBox1.TextBoxWidth = 96;
			//
			// mailDisplayer1
			//
			this.mailDisplayer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mailDisplayer1.Location = new System.Drawing.Point(0, 0);
			this.mailDisplayer1.MailMessage = null;
			this.mailDisplayer1.Name = "mailDisplayer1";
			this.mailDisplayer1.Size = new System.Drawing.Size(513, 456);
			this.mailDisplayer1.TabIndex = 0;
			//
			// MailListForm
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(793, 481);
			this.Controls.Add(this.chkAutoSend);
			this.Controls.Add(this.splitContainer1);
			this.Controls.Add(this.tsMain);
			this.Name = "MailListForm";
			this.Text = "邮件列表";
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.tabMain.ResumeLayout(false);
			this.tabMail.ResumeLayout(false);
			this.tabCust.ResumeLayout(false);
			this.splitContainer2.Panel1.ResumeLayout(false);
			this.splitContainer2.Panel2.ResumeLayout(false);
			this.splitContainer2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.lvwMailHeader)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		
	}
}
