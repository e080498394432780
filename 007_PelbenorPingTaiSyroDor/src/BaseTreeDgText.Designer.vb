<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseTreeDgText
    Inherits Pelbenor.PingTai.SyroDor.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.SplitMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PelbeNorTreeView1 = New PelbeNor.PingTai.ListGrid.PelbeNorTreeView
        Me.PelbeNorDataGridView1 = New PelbeNor.PingTai.ListGrid.PelbeNorDataGridView
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.TreeDg = New PelbeNor.PingTai.GalriFen.TreeDgCtl
        Me.CsGroupBox1 = New PelbeNor.PingTai.DataGridEdit.CSGroupBox
        Me.SplitMenu.SuspendLayout()
        CType(Me.PelbeNorDataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem1.Text = "垂直显示"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem2.Text = "水平显示"
        '
        'SplitMenu
        '
        Me.SplitMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.SplitMenu.Name = "SplitMenu"
        Me.SplitMenu.Size = New System.Drawing.Size(141, 48)
        '
        'PelbeNorTreeView1
        '
        Me.PelbeNorTreeView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.PelbeNorTreeView1.Location = New System.Drawing.Point(0, 0)
        Me.PelbeNorTreeView1.Name = "PelbeNorTreeView1"
        Me.PelbeNorTreeView1.SelectedNode = Nothing
        Me.PelbeNorTreeView1.Size = New System.Drawing.Size(87, 267)
        Me.PelbeNorTreeView1.TabIndex = 0
        '
        'PelbeNorDataGridView1
        '
        Me.PelbeNorDataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PelbeNorDataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.PelbeNorDataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.PelbeNorDataGridView1.DefaultCellStyle = DataGridViewCellStyle14
        Me.PelbeNorDataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PelbeNorDataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.PelbeNorDataGridView1.m_DataTable = Nothing
        Me.PelbeNorDataGridView1.m_DataView = Nothing
        Me.PelbeNorDataGridView1.m_DokHeadCol = Nothing
        Me.PelbeNorDataGridView1.MultiSelect = False
        Me.PelbeNorDataGridView1.Name = "PelbeNorDataGridView1"
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PelbeNorDataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.PelbeNorDataGridView1.RowTemplate.Height = 23
        Me.PelbeNorDataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.PelbeNorDataGridView1.Size = New System.Drawing.Size(212, 293)
        Me.PelbeNorDataGridView1.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.ContextMenuStrip = Me.SplitMenu
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 28)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeDg)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.CsGroupBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(744, 352)
        Me.SplitContainer1.SplitterDistance = 313
        Me.SplitContainer1.TabIndex = 4
        '
        'TreeDg
        '
        Me.TreeDg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDg.Location = New System.Drawing.Point(0, 0)
        Me.TreeDg.Name = "TreeDg"
        Me.TreeDg.Size = New System.Drawing.Size(309, 348)
        Me.TreeDg.TabIndex = 0
        '
        'CsGroupBox1
        '
        Me.CsGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CsGroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.CsGroupBox1.M_GBText = "CsGroupBox1"
        Me.CsGroupBox1.Name = "CsGroupBox1"
        Me.CsGroupBox1.Size = New System.Drawing.Size(423, 348)
        Me.CsGroupBox1.TabIndex = 0
        Me.CsGroupBox1.TabStop = False
        Me.CsGroupBox1.Text = "CsGroupBox1"
        '
        'BaseTreeDgText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.ClientSize = New System.Drawing.Size(744, 380)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "BaseTreeDgText"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.SplitMenu.ResumeLayout(False)
        CType(Me.PelbeNorDataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents PelbeNorTreeView1 As PelbeNor.PingTai.ListGrid.PelbeNorTreeView
    Public WithEvents PelbeNorDataGridView1 As PelbeNor.PingTai.ListGrid.PelbeNorDataGridView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeDg As PelbeNor.PingTai.GalriFen.TreeDgCtl
    Friend WithEvents CsGroupBox1 As PelbeNor.PingTai.DataGridEdit.CSGroupBox
End Class
