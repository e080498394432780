<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainForm))
        Me.TS = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.TS1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.TS2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TS.SuspendLayout()
        Me.TS1.SuspendLayout()
        Me.TS2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TS
        '
        Me.TS.BackColor = System.Drawing.Color.Sienna
        Me.TS.BackgroundImage = CType(resources.GetObject("TS.BackgroundImage"), System.Drawing.Image)
        Me.TS.Dock = System.Windows.Forms.DockStyle.Left
        Me.TS.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1})
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.ShowItemToolTips = False
        Me.TS.Size = New System.Drawing.Size(24, 498)
        Me.TS.TabIndex = 0
        Me.TS.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'Ilst
        '
        Me.Ilst.ImageStream = CType(resources.GetObject("Ilst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Ilst.TransparentColor = System.Drawing.Color.Transparent
        Me.Ilst.Images.SetKeyName(0, "")
        Me.Ilst.Images.SetKeyName(1, "")
        Me.Ilst.Images.SetKeyName(2, "")
        Me.Ilst.Images.SetKeyName(3, "")
        Me.Ilst.Images.SetKeyName(4, "")
        Me.Ilst.Images.SetKeyName(5, "")
        Me.Ilst.Images.SetKeyName(6, "")
        Me.Ilst.Images.SetKeyName(7, "")
        Me.Ilst.Images.SetKeyName(8, "")
        Me.Ilst.Images.SetKeyName(9, "")
        Me.Ilst.Images.SetKeyName(10, "")
        Me.Ilst.Images.SetKeyName(11, "")
        Me.Ilst.Images.SetKeyName(12, "")
        Me.Ilst.Images.SetKeyName(13, "")
        Me.Ilst.Images.SetKeyName(14, "")
        Me.Ilst.Images.SetKeyName(15, "")
        Me.Ilst.Images.SetKeyName(16, "")
        Me.Ilst.Images.SetKeyName(17, "")
        Me.Ilst.Images.SetKeyName(18, "")
        Me.Ilst.Images.SetKeyName(19, "许可证管理.ico")
        Me.Ilst.Images.SetKeyName(20, "findjoin.ico")
        Me.Ilst.Images.SetKeyName(21, "grouporg.ico")
        '
        'TS1
        '
        Me.TS1.BackColor = System.Drawing.Color.Sienna
        Me.TS1.BackgroundImage = CType(resources.GetObject("TS1.BackgroundImage"), System.Drawing.Image)
        Me.TS1.Dock = System.Windows.Forms.DockStyle.Left
        Me.TS1.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton3})
        Me.TS1.Location = New System.Drawing.Point(24, 0)
        Me.TS1.Name = "TS1"
        Me.TS1.Size = New System.Drawing.Size(24, 498)
        Me.TS1.TabIndex = 2
        Me.TS1.Text = "ToolStrip1"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(21, 20)
        Me.ToolStripButton3.Text = "ToolStripButton3"
        '
        'TS2
        '
        Me.TS2.BackColor = System.Drawing.SystemColors.ControlText
        Me.TS2.BackgroundImage = CType(resources.GetObject("TS2.BackgroundImage"), System.Drawing.Image)
        Me.TS2.Dock = System.Windows.Forms.DockStyle.Left
        Me.TS2.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TS2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton2})
        Me.TS2.Location = New System.Drawing.Point(48, 0)
        Me.TS2.Name = "TS2"
        Me.TS2.Size = New System.Drawing.Size(32, 498)
        Me.TS2.TabIndex = 3
        Me.TS2.Text = "ToolStrip1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(29, 20)
        Me.ToolStripButton2.Text = "ToolStripButton3"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("隶书", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label1.Location = New System.Drawing.Point(382, 225)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 35)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Label1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Location = New System.Drawing.Point(436, 447)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 19)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Label2"
        '
        'frmMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(1050, 498)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TS2)
        Me.Controls.Add(Me.TS1)
        Me.Controls.Add(Me.TS)
        Me.Name = "frmMainForm"
        Me.Text = "主界面"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TS.ResumeLayout(False)
        Me.TS.PerformLayout()
        Me.TS1.ResumeLayout(False)
        Me.TS1.PerformLayout()
        Me.TS2.ResumeLayout(False)
        Me.TS2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TS As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents TS1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TS2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
