<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseTreeDgTab
    Inherits System.Windows.Forms.Form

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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TreeDg = New Pelbenor.PingTai.SyroDor.TreeDgCtl()
        Me.CsTab = New Pelbenor.PingTai.SyroDor.CSTabCtl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TS = New System.Windows.Forms.ToolStrip()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitMenu.SuspendLayout()
        Me.CsTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.ContextMenuStrip = Me.SplitMenu
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 34)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeDg)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.CsTab)
        Me.SplitContainer1.Size = New System.Drawing.Size(827, 420)
        Me.SplitContainer1.SplitterDistance = 259
        Me.SplitContainer1.TabIndex = 4
        '
        'SplitMenu
        '
        Me.SplitMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.SplitMenu.Name = "SplitMenu"
        Me.SplitMenu.Size = New System.Drawing.Size(153, 70)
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
        'TreeDg
        '
        Me.TreeDg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeDg.Location = New System.Drawing.Point(0, 0)
        Me.TreeDg.Name = "TreeDg"
        Me.TreeDg.Size = New System.Drawing.Size(823, 255)
        Me.TreeDg.TabIndex = 0
        '
        'CsTab
        '
        Me.CsTab.Controls.Add(Me.TabPage1)
        Me.CsTab.Controls.Add(Me.TabPage2)
        Me.CsTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CsTab.Location = New System.Drawing.Point(0, 0)
        Me.CsTab.Name = "CsTab"
        Me.CsTab.SelectedIndex = 0
        Me.CsTab.Size = New System.Drawing.Size(823, 153)
        Me.CsTab.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(815, 128)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(815, 128)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TS
        '
        Me.TS.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TS.ImageScalingSize = New System.Drawing.Size(16, 13)
        Me.TS.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(827, 25)
        Me.TS.TabIndex = 5
        Me.TS.Text = "ToolStrip1"
        '
        'BaseTreeDgTab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(827, 454)
        Me.Controls.Add(Me.TS)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "BaseTreeDgTab"
        Me.Text = "BaseTreeDgTab"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitMenu.ResumeLayout(False)
        Me.CsTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents SplitMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TS As System.Windows.Forms.ToolStrip
    Public WithEvents TreeDg As Pelbenor.PingTai.SyroDor.TreeDgCtl
    Public WithEvents CsTab As Pelbenor.PingTai.SyroDor.CSTabCtl
End Class
