/*
 * A modal dialog for searching customers by code and name, ticking rows in a checkbox column and
 * handing the ticked rows back to the caller. The constructor adds toolbar buttons whose names are
 * the key constants, and toolStrip1_ItemClicked dispatches on those names. DoSearch queries with a
 * WHERE clause built from the filter boxes in panel1 and binds the result to the grid as m_data.
 * The Select button commits pending edits, collects rows whose Sel value is 1 into SelRows, and
 * closes with OK only when at least one row is ticked.
 */
using System.Windows.Forms;
using System.Data;
using Pelbenor.PingTai.PelbeNorPublicEnum;
using static Pelbenor.PingTai.PelbeNorEnum;
using System;

namespace Pelbenor.PingTai.GarneVan
{
    /// <summary> 选择客户窗口
    /// 
    /// </summary>
    public class SelectCustomForm : Form
    {
        /// <summary>
        /// Button keys: each constant is passed as the item name when the button is added and
        /// compared in toolStrip1_ItemClicked, so both uses must stay identical.
        /// </summary>
        private const string SELECT = "select";

        private const string SELALL = "SelAll";

        private const string SEARCH = "Search";

        private const string CLEARALL = "ClearAll";

        private const string EXIT = "exit";

        /// <summary>
        /// Result of the last search and the grid's data source; null until the first search, so
        /// Select, select-all and clear-all do nothing before one.
        /// </summary>
        private DataTable m_data;
        /// <summary>
        /// Set by the Select button; the caller reads it after ShowDialog returns OK, when it holds
        /// at least one row.
        /// </summary>
        public System.Data.DataRow[] SelRows = null;

        private System.ComponentModel.IContainer components;
        private Panel panel1;
        private ToolStrip toolStrip1;
        private ImageList imageList1;
        private DataGridView grid;
        private StatusStrip statusInfo;
        private ToolStripStatusLabel resultLabel;
        private CaptionRangeTextBox txtCustCode;
        private CaptionTextBox txtCustName;
        private DataGridViewCheckBoxColumn Sel;
        private DataGridViewTextBoxColumn CustNo;
        private DataGridViewTextBoxColumn CustName;
        private DataGridViewTextBoxColumn EMail;
        public SelectCustomForm()
        {
            InitializeComponent();
            // The image list is assigned before the buttons are added so their image keys, such as
            // "execute.bmp", resolve against imageList1.
            toolStrip1.ImageList = imageList1;

            Util.AddButton(toolStrip1, "选择", SELECT, PelbeNorStripButton.按钮, "", "execute.bmp");
            Util.AddSeperator(toolStrip1);
            Util.AddButton(toolStrip1, "检索", SEARCH, PelbeNorStripButton.按钮, "", "search.bmp");
            Util.AddSeperator(toolStrip1);
            Util.AddButton(toolStrip1, "全选", SELALL, PelbeNorStripButton.按钮, "", "select all.bmp");
            Util.AddButton(toolStrip1, "全清", CLEARALL, PelbeNorStripButton.按钮, "", "undo.bmp");
            Util.AddSeperator(toolStrip1);
            Util.AddButton(toolStrip1, "退出", EXIT, PelbeNorStripButton.按钮, "", "exit.bmp");
        }

        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (e.ClickedItem.Name == SELECT)
            {
                if (m_data != null)
                {
                    // Ending the edit and clearing the current cell writes a checkbox still in
                    // edit mode into m_data; otherwise the last tick might not be seen by the
                    // filter below.
                    this.grid.EndEdit();
                    this.grid.CurrentCell = null;
                    SelRows = m_data.Select("Sel=1");
                    // With no ticked rows the dialog simply stays open and DialogResult is left
                    // unset.
                    if (SelRows.Length > 0)
                    {
                        this.DialogResult = DialogResult.OK;
                        this.Close();
                    }
                }
            }
            else if (e.ClickedItem.Name == SEARCH)
            {
                DoSearch();
            }
            else if (e.ClickedItem.Name == SELALL)
            {
                DoSelectAll();
            }
            else if (e.ClickedItem.Name == CLEARALL)
            {
                DoClearAll();
            }
            else if (e.ClickedItem.Name == EXIT)
            {
                this.Close();
            }
        }

        /// <summary>
        /// 检索数据
        /// </summary>
        private void DoSearch()
        {
            // Builds the WHERE text from the filter controls in panel1; it is inserted into the
            // query as it comes.
            string condition = Util.GetWhereCondition(panel1.Controls);
            // "0 as Sel" gives every result row an unticked value for the Sel checkbox column; the
            // other fields bind to grid columns by DataPropertyName.
            string sql = string.Format(
                " select 0 as Sel,FNo,FHName,FHmail FROM  BSCust WHERE {0}",
                condition);
            m_data = BaseFunctonWrapper.GetDataTable(sql);
            // Rebinding replaces the earlier result, so ticks from a previous search are lost.
            this.grid.DataSource = m_data;
            if (m_data.Rows.Count > 0)
            {
                resultLabel.Text = string.Format("检索到{0}条数据.", m_data.Rows.Count);
            }
            else
            {
                resultLabel.Text = "没有数据.";
            }



        }

        /// <summary>
        /// 全选
        /// </summary>
        private void DoSelectAll()
        {
            if (m_data == null) return;
            foreach (DataRow row in m_data.Rows)
            {
                // Written to the DataTable, so the bound grid shows the tick without further
                // refresh.
                row["Sel"] = 1;
            }
        }
        //全清
        private void DoClearAll()
        {
            if (m_data == null) return;
            foreach (DataRow row in m_data.Rows)
            {
                row["Sel"] = 0;
            }
        }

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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SelectCustomForm));
            this.panel1 = new System.Windows.Forms.Panel();
            this.txtCustName = new CaptionTextBox();
            this.txtCustCode = new CaptionRangeTextBox();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.grid = new System.Windows.Forms.DataGridView();
            this.Sel = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.CustNo = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CustName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.EMail = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.statusInfo = new System.Windows.Forms.StatusStrip();
            this.resultLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
            this.statusInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.txtCustName);
            this.panel1.Controls.Add(this.txtCustCode);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 25);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(632, 73);
            this.panel1.TabIndex = 0;
            // 
            // txtCustName
            // 
            this.txtCustName._ConditionType = ConditionTypeEnum.AllLike;
            this.txtCustName._FieldName = "FHName";
            this.txtCustName.Caption = "客户名称:";
            this.txtCustName.LabelWidth = 50;
            this.txtCustName.Location = new System.Drawing.Point(21, 35);
            this.txtCustName.Name = "txtCustName";
            this.txtCustName.Size = new System.Drawing.Size(307, 21);
            this.txtCustName.TabIndex = 1;
            this.txtCustName.TextBoxWidth = 257;
            // 
            // txtCustCode
            // 
            this.txtCustCode._FiledName = "FNO";
            this.txtCustCode.Caption = "客户编号:";
            this.txtCustCode.Location = new System.Drawing.Point(21, 3);
            this.txtCustCode.Name = "txtCustCode";
            this.txtCustCode.Size = new System.Drawing.Size(307, 26);
            this.txtCustCode.TabIndex = 0;
            // 
            // toolStrip1
            // 
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(632, 25);
            this.toolStrip1.TabIndex = 1;
            this.toolStrip1.Text = "toolStrip1";
            this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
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
            // grid
            // 
            this.grid.AllowUserToAddRows = false;
            this.grid.AllowUserToDeleteRows = false;
            this.grid.BackgroundColor = System.Drawing.Color.WhiteSmoke;
            this.grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.grid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Sel,
            this.CustNo,
            this.CustName,
            this.EMail});
            this.grid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.grid.Location = new System.Drawing.Point(0, 98);
            this.grid.Name = "grid";
            this.grid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.grid.RowTemplate.Height = 23;
            this.grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grid.Size = new System.Drawing.Size(632, 281);
            this.grid.TabIndex = 2;
            // 
            // Sel
            // 
            this.Sel.DataPropertyName = "Sel";
            this.Sel.FalseValue = "0";
            this.Sel.FillWeight = 27.16469F;
            this.Sel.HeaderText = "选择";
            this.Sel.Name = "Sel";
            this.Sel.TrueValue = "1";
            this.Sel.Width = 40;
            // 
            // CustNo
            // 
            this.CustNo.DataPropertyName = "FNo";
            this.CustNo.FillWeight = 103.1809F;
            this.CustNo.HeaderText = "客户代码";
            this.CustNo.Name = "CustNo";
            this.CustNo.ReadOnly = true;
            this.CustNo.Width = 152;
            // 
            // CustName
            // 
            this.CustName.DataPropertyName = "FHName";
            this.CustName.FillWeight = 125.544F;
            this.CustName.HeaderText = "客户名称";
            this.CustName.Name = "CustName";
            this.CustName.ReadOnly = true;
            this.CustName.Width = 185;
            // 
            // EMail
            // 
            this.EMail.DataPropertyName = "FHMail";
            this.EMail.FillWeight = 144.1104F;
            this.EMail.HeaderText = "EMail";
            this.EMail.Name = "EMail";
            this.EMail.ReadOnly = true;
            this.EMail.Width = 212;
            // 
            // statusInfo
            // 
            this.statusInfo.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.resultLabel});
            this.statusInfo.Location = new System.Drawing.Point(0, 357);
            this.statusInfo.Name = "statusInfo";
            this.statusInfo.Size = new System.Drawing.Size(632, 22);
            this.statusInfo.TabIndex = 3;
            // 
            // resultLabel
            // 
            this.resultLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.resultLabel.Name = "resultLabel";
            this.resultLabel.Size = new System.Drawing.Size(617, 17);
            this.resultLabel.Spring = true;
            this.resultLabel.Text = "就绪";
            this.resultLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // SelectCustomForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(632, 379);
            this.Controls.Add(this.statusInfo);
            this.Controls.Add(this.grid);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.toolStrip1);
            this.Name = "SelectCustomForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "选择客户";
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
            this.statusInfo.ResumeLayout(false);
            this.statusInfo.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
