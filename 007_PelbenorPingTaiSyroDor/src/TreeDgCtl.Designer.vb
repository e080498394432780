<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TreeDgCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TreeDgCtl))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TreeViewTB = New System.Windows.Forms.ToolStrip()
        Me.TV = New Pelbenor.PingTai.PelbeNorDataView.PelbeNorTreeView()
        Me.DG = New Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView()
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitMenu.SuspendLayout()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.ContextMenuStrip = Me.SplitMenu
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeViewTB)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TV)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DG)
        Me.SplitContainer1.Size = New System.Drawing.Size(684, 345)
        Me.SplitContainer1.SplitterDistance = 198
        Me.SplitContainer1.TabIndex = 8
        '
        'SplitMenu
        '
        Me.SplitMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripSeparator1, Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.SplitMenu.Name = "SplitMenu"
        Me.SplitMenu.Size = New System.Drawing.Size(149, 98)
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(148, 22)
        Me.ToolStripMenuItem3.Text = "过滤条件设置"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(148, 22)
        Me.ToolStripMenuItem4.Text = "删除过滤条件"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(145, 6)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(148, 22)
        Me.ToolStripMenuItem1.Text = "垂直显示"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(148, 22)
        Me.ToolStripMenuItem2.Text = "水平显示"
        '
        'TreeViewTB
        '
        Me.TreeViewTB.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TreeViewTB.Location = New System.Drawing.Point(0, 320)
        Me.TreeViewTB.Name = "TreeViewTB"
        Me.TreeViewTB.Size = New System.Drawing.Size(198, 25)
        Me.TreeViewTB.TabIndex = 1
        Me.TreeViewTB.Text = "ToolStrip1"
        '
        'TV
        '
        Me.TV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TV.Location = New System.Drawing.Point(0, 0)
        Me.TV.Name = "TV"
        Me.TV.SelectedNode = Nothing
        Me.TV.Size = New System.Drawing.Size(198, 317)
        Me.TV.TabIndex = 0
        '
        'DG
        '
        Me.DG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DG.Location = New System.Drawing.Point(0, 0)
        Me.DG.m_DataTable = Nothing
        Me.DG.m_DataView = Nothing
        Me.DG.m_DokHeadCol = Nothing
        Me.DG.MultiSelect = False
        Me.DG.Name = "DG"
        Me.DG.RowTemplate.Height = 23
        Me.DG.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DG.Size = New System.Drawing.Size(482, 345)
        Me.DG.TabIndex = 0
        '
        'Ilst
        '
        Me.Ilst.ImageStream = CType(resources.GetObject("Ilst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Ilst.TransparentColor = System.Drawing.Color.Transparent
        Me.Ilst.Images.SetKeyName(0, "Copy")
        Me.Ilst.Images.SetKeyName(1, "PrintPreView")
        Me.Ilst.Images.SetKeyName(2, "Edit")
        Me.Ilst.Images.SetKeyName(3, "")
        Me.Ilst.Images.SetKeyName(4, "")
        Me.Ilst.Images.SetKeyName(5, "Setup")
        Me.Ilst.Images.SetKeyName(6, "Reflesh")
        Me.Ilst.Images.SetKeyName(7, "Filter")
        Me.Ilst.Images.SetKeyName(8, "UnClosed")
        Me.Ilst.Images.SetKeyName(9, "Import")
        Me.Ilst.Images.SetKeyName(10, "AddRow")
        Me.Ilst.Images.SetKeyName(11, "Save")
        Me.Ilst.Images.SetKeyName(12, "AddGroup")
        Me.Ilst.Images.SetKeyName(13, "Add")
        Me.Ilst.Images.SetKeyName(14, "Delete")
        Me.Ilst.Images.SetKeyName(15, "Find")
        Me.Ilst.Images.SetKeyName(16, "Print")
        Me.Ilst.Images.SetKeyName(17, "EditGroup")
        Me.Ilst.Images.SetKeyName(18, "")
        Me.Ilst.Images.SetKeyName(19, "Use")
        Me.Ilst.Images.SetKeyName(20, "UnUse")
        Me.Ilst.Images.SetKeyName(21, "")
        Me.Ilst.Images.SetKeyName(22, "")
        Me.Ilst.Images.SetKeyName(23, "DelGroup")
        Me.Ilst.Images.SetKeyName(24, "")
        Me.Ilst.Images.SetKeyName(25, "UnUse")
        Me.Ilst.Images.SetKeyName(26, "Cut")
        Me.Ilst.Images.SetKeyName(27, "Past")
        Me.Ilst.Images.SetKeyName(28, "Default")
        Me.Ilst.Images.SetKeyName(29, "Create")
        Me.Ilst.Images.SetKeyName(30, "FuJian")
        Me.Ilst.Images.SetKeyName(31, "Closed")
        Me.Ilst.Images.SetKeyName(32, "Export")
        Me.Ilst.Images.SetKeyName(33, "BatchEdit")
        Me.Ilst.Images.SetKeyName(34, "Check")
        Me.Ilst.Images.SetKeyName(35, "UnCheck")
        Me.Ilst.Images.SetKeyName(36, "Exits")
        Me.Ilst.Images.SetKeyName(37, "ForbidMsg.ico")
        Me.Ilst.Images.SetKeyName(38, "verifydialog.ico")
        Me.Ilst.Images.SetKeyName(39, "ZuoFei")
        Me.Ilst.Images.SetKeyName(40, "UnZuoFei")
        Me.Ilst.Images.SetKeyName(41, "ViewDown")
        Me.Ilst.Images.SetKeyName(42, "ViewUp")
        Me.Ilst.Images.SetKeyName(43, "CalsaVan")
        '
        'TreeDgCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "TreeDgCtl"
        Me.Size = New System.Drawing.Size(684, 345)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitMenu.ResumeLayout(False)
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeViewTB As System.Windows.Forms.ToolStrip
    Public WithEvents TV As Pelbenor.PingTai.PelbeNorDataView.PelbeNorTreeView
    Public WithEvents DG As Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
    Friend WithEvents SplitMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem

End Class
