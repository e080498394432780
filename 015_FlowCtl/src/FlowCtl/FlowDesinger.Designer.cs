using Pelbenor.PingTai.Properties;

namespace FlowCtl
{
    partial class FlowDesinger
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FlowDesinger));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.picFlow = new System.Windows.Forms.PictureBox();
            this.grid = new System.Windows.Forms.PropertyGrid();
            this.tool = new System.Windows.Forms.ToolStrip();
            this.tlbAdd = new System.Windows.Forms.ToolStripButton();
            this.tlbDel = new System.Windows.Forms.ToolStripButton();
            this.toolBefore = new System.Windows.Forms.ToolStripButton();
            this.toolAfter = new System.Windows.Forms.ToolStripButton();
            this.toolSave = new System.Windows.Forms.ToolStripButton();
            this.toolAddArrow = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolAddUpArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddDownArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddLeftArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddRightArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddLeftUpArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddRightUpArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddLeftDownArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.toolAddRightDownArrow = new System.Windows.Forms.ToolStripMenuItem();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picFlow)).BeginInit();
            this.tool.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 25);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Panel1.Controls.Add(this.picFlow);
            this.splitContainer1.Panel2.Controls.Add(this.grid);
            this.splitContainer1.Size = new System.Drawing.Size(706, 381);
            this.splitContainer1.SplitterDistance = 500;
            this.splitContainer1.TabIndex = 3;
            // 
            // picFlow
            // 
            this.picFlow.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picFlow.Location = new System.Drawing.Point(0, 0);
            this.picFlow.Name = "picFlow";
            this.picFlow.Size = new System.Drawing.Size(500, 381);
            this.picFlow.TabIndex = 0;
            this.picFlow.TabStop = false;
            this.picFlow.MouseMove += new System.Windows.Forms.MouseEventHandler(this.picFlow_MouseMove);
            this.picFlow.MouseDown += new System.Windows.Forms.MouseEventHandler(this.picFlow_MouseDown);
            this.picFlow.Paint += new System.Windows.Forms.PaintEventHandler(this.picFlow_Paint);
            this.picFlow.MouseUp += new System.Windows.Forms.MouseEventHandler(this.picFlow_MouseUp);
            // 
            // grid
            // 
            this.grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grid.Location = new System.Drawing.Point(0, 0);
            this.grid.Name = "grid";
            this.grid.Size = new System.Drawing.Size(202, 381);
            this.grid.TabIndex = 0;
            this.grid.PropertyValueChanged += new System.Windows.Forms.PropertyValueChangedEventHandler(this.propGrid_PropertyValueChanged);
            // 
            // tool
            // 
            this.tool.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tlbAdd,
            this.tlbDel,
            this.toolBefore,
            this.toolAfter,
            this.toolSave,
            this.toolAddArrow});
            this.tool.Location = new System.Drawing.Point(0, 0);
            this.tool.Name = "tool";
            this.tool.Size = new System.Drawing.Size(706, 25);
            this.tool.TabIndex = 2;
            this.tool.Text = "保存";
            // 
            // tlbAdd
            // 
            this.tlbAdd.Image = ((System.Drawing.Image)(resources.GetObject("tlbAdd.Image")));
            this.tlbAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tlbAdd.Name = "tlbAdd";
            this.tlbAdd.Size = new System.Drawing.Size(49, 22);
            this.tlbAdd.Text = "新增";
            this.tlbAdd.Click += new System.EventHandler(this.tlbAdd_Click);
            // 
            // tlbDel
            // 
            this.tlbDel.Image = ((System.Drawing.Image)(resources.GetObject("tlbDel.Image")));
            this.tlbDel.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tlbDel.Name = "tlbDel";
            this.tlbDel.Size = new System.Drawing.Size(49, 22);
            this.tlbDel.Text = "删除";
            this.tlbDel.Click += new System.EventHandler(this.tlbDel_Click);
            // 
            // toolBefore
            // 
            this.toolBefore.Image = ((System.Drawing.Image)(resources.GetObject("toolBefore.Image")));
            this.toolBefore.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolBefore.Name = "toolBefore";
            this.toolBefore.Size = new System.Drawing.Size(49, 22);
            this.toolBefore.Text = "置前";
            this.toolBefore.Click += new System.EventHandler(this.toolBefore_Click);
            // 
            // toolAfter
            // 
            this.toolAfter.Image = ((System.Drawing.Image)(resources.GetObject("toolAfter.Image")));
            this.toolAfter.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolAfter.Name = "toolAfter";
            this.toolAfter.Size = new System.Drawing.Size(49, 22);
            this.toolAfter.Text = "置后";
            this.toolAfter.Click += new System.EventHandler(this.toolAfter_Click);
            // 
            // toolSave
            // 
            this.toolSave.Image = ((System.Drawing.Image)(resources.GetObject("toolSave.Image")));
            this.toolSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolSave.Name = "toolSave";
            this.toolSave.Size = new System.Drawing.Size(49, 22);
            this.toolSave.Text = "保存";
            this.toolSave.Click += new System.EventHandler(this.toolSave_Click);
            // 
            // toolAddArrow
            // 
            this.toolAddArrow.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolAddUpArrow,
            this.toolAddDownArrow,
            this.toolAddLeftArrow,
            this.toolAddRightArrow,
            this.toolAddLeftUpArrow,
            this.toolAddRightUpArrow,
            this.toolAddLeftDownArrow,
            this.toolAddRightDownArrow});
            this.toolAddArrow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolAddArrow.Name = "toolAddArrow";
            this.toolAddArrow.Size = new System.Drawing.Size(42, 22);
            this.toolAddArrow.Text = "箭头";
            // 
            // toolAddUpArrow
            // 
            this.toolAddUpArrow.Image = Resources.UpArrow;
            this.toolAddUpArrow.Name = "toolAddUpArrow";
            this.toolAddUpArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddUpArrow.Text = "新增上箭头";
            this.toolAddUpArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddDownArrow
            // 
            this.toolAddDownArrow.Image = Resources.DownArrow;
            this.toolAddDownArrow.Name = "toolAddDownArrow";
            this.toolAddDownArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddDownArrow.Text = "新增下箭头";
            this.toolAddDownArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddLeftArrow
            // 
            this.toolAddLeftArrow.Image = Resources.LeftArrow;
            this.toolAddLeftArrow.Name = "toolAddLeftArrow";
            this.toolAddLeftArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddLeftArrow.Text = "新增左箭头";
            this.toolAddLeftArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddRightArrow
            // 
            this.toolAddRightArrow.Image = Resources.RightArrow;
            this.toolAddRightArrow.Name = "toolAddRightArrow";
            this.toolAddRightArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddRightArrow.Text = "新增右箭头";
            this.toolAddRightArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddLeftUpArrow
            // 
            this.toolAddLeftUpArrow.Image = Resources.LeftUpArrow;
            this.toolAddLeftUpArrow.Name = "toolAddLeftUpArrow";
            this.toolAddLeftUpArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddLeftUpArrow.Text = "新增左上箭头";
            this.toolAddLeftUpArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddRightUpArrow
            // 
            this.toolAddRightUpArrow.Image = Resources.RightUpArrow;
            this.toolAddRightUpArrow.Name = "toolAddRightUpArrow";
            this.toolAddRightUpArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddRightUpArrow.Text = "新增右上箭头";
            this.toolAddRightUpArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddLeftDownArrow
            // 
            this.toolAddLeftDownArrow.Image = Resources.LeftDown;
            this.toolAddLeftDownArrow.Name = "toolAddLeftDownArrow";
            this.toolAddLeftDownArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddLeftDownArrow.Text = "新增左下箭头";
            this.toolAddLeftDownArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // toolAddRightDownArrow
            // 
            this.toolAddRightDownArrow.Image = Resources.RightDown;
            this.toolAddRightDownArrow.Name = "toolAddRightDownArrow";
            this.toolAddRightDownArrow.Size = new System.Drawing.Size(152, 22);
            this.toolAddRightDownArrow.Text = "新增右下箭头";
            this.toolAddRightDownArrow.Click += new System.EventHandler(this.AddArrow);
            // 
            // FlowDesinger
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(706, 406);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.tool);
            this.KeyPreview = true;
            this.Name = "FlowDesinger";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "流程图设计器";
            this.Resize += new System.EventHandler(this.FlowDesinger_Resize);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FlowDesinger_KeyDown);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picFlow)).EndInit();
            this.tool.ResumeLayout(false);
            this.tool.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.PictureBox picFlow;
        private System.Windows.Forms.ToolStripButton tlbAdd;
        private System.Windows.Forms.ToolStripButton tlbDel;
        private System.Windows.Forms.ToolStrip tool;
        private System.Windows.Forms.PropertyGrid grid;
        private System.Windows.Forms.ToolStripButton toolBefore;
        private System.Windows.Forms.ToolStripButton toolAfter;
        private System.Windows.Forms.ToolStripButton toolSave;
        private System.Windows.Forms.ToolStripDropDownButton toolAddArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddUpArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddDownArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddLeftArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddRightArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddLeftUpArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddRightUpArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddLeftDownArrow;
        private System.Windows.Forms.ToolStripMenuItem toolAddRightDownArrow;
    }
}
