namespace Pelbenor.PingTai.GarneVan
{
    partial class SelectCustTreeListForm
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.StatusStrip statusInfo;
        private System.Windows.Forms.ToolStripStatusLabel resultLabel;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.TreeView tvwCust;
        private System.Windows.Forms.ImageList imglstCust;
         
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectCustTreeListForm));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.statusInfo = new System.Windows.Forms.StatusStrip();
            this.resultLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tvwCust = new System.Windows.Forms.TreeView();
            this.imglstCust = new System.Windows.Forms.ImageList(this.components);
            this.statusInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Fuchsia;
            this.imageList1.Images.SetKeyName(0, "search.bmp");
            this.imageList1.Images.SetKeyName(1, "select all.bmp");
            this.imageList1.Images.SetKeyName(2, "undo.bmp");
            this.imageList1.Images.SetKeyName(3, "execute.bmp");
            this.imageList1.Images.SetKeyName(4, "exit.bmp");
            // 
            // statusInfo
            // 
            this.statusInfo.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.resultLabel});
            this.statusInfo.Location = new System.Drawing.Point(0, 395);
            this.statusInfo.Name = "statusInfo";
            this.statusInfo.Size = new System.Drawing.Size(370, 23);
            this.statusInfo.TabIndex = 5;
            // 
            // resultLabel
            // 
            this.resultLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.resultLabel.Name = "resultLabel";
            this.resultLabel.Size = new System.Drawing.Size(355, 18);
            this.resultLabel.Spring = true;
            this.resultLabel.Text = "就绪";
            this.resultLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // toolStrip1
            // 
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(370, 25);
            this.toolStrip1.TabIndex = 4;
            this.toolStrip1.Text = "toolStrip1";
            this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
            // 
            // tvwCust
            // 
            this.tvwCust.CheckBoxes = true;
            this.tvwCust.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvwCust.ImageKey = "box closed.bmp";
            this.tvwCust.ImageList = this.imglstCust;
            this.tvwCust.Location = new System.Drawing.Point(0, 25);
            this.tvwCust.Name = "tvwCust";
            this.tvwCust.SelectedImageKey = "box closed.bmp";
            this.tvwCust.Size = new System.Drawing.Size(370, 370);
            this.tvwCust.TabIndex = 6;
            this.tvwCust.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.tvwCust_AfterCheck);
            this.tvwCust.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.tvwCust_BeforeExpand);
            // 
            // imglstCust
            // 
            this.imglstCust.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imglstCust.ImageStream")));
            this.imglstCust.TransparentColor = System.Drawing.Color.Fuchsia;
            this.imglstCust.Images.SetKeyName(0, "box closed.bmp");
            this.imglstCust.Images.SetKeyName(1, "box open.bmp");
            // 
            // SelectCustTreeListForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(370, 418);
            this.Controls.Add(this.tvwCust);
            this.Controls.Add(this.statusInfo);
            this.Controls.Add(this.toolStrip1);
            this.Name = "SelectCustTreeListForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "选择客户组";
            this.Load += new System.EventHandler(this.SelectCustTreeListForm_Load);
            this.statusInfo.ResumeLayout(false);
            this.statusInfo.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
