<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetUp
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSetUp))
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("abc")
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.cmbLuoJi = New System.Windows.Forms.ComboBox
        Me.CoboQuitFind = New System.Windows.Forms.ComboBox
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.lvHead = New System.Windows.Forms.ListView
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.Button7 = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.CSLG = New PelbeNor.PingTai.ListGrid.PelbeNorListGrid
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(55, 361)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(45, 23)
        Me.Button6.TabIndex = 57
        Me.Button6.Text = "全清"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(6, 361)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(45, 23)
        Me.Button5.TabIndex = 56
        Me.Button5.Text = "全选"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(376, 449)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 26)
        Me.Button4.TabIndex = 55
        Me.Button4.Text = "取消"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(295, 449)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 26)
        Me.Button3.TabIndex = 54
        Me.Button3.Text = "确定"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(196, 91)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(59, 16)
        Me.Label12.TabIndex = 53
        Me.Label12.Text = "逻辑关系"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(196, 65)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(59, 16)
        Me.Label11.TabIndex = 52
        Me.Label11.Text = "查找字段"
        '
        'cmbLuoJi
        '
        Me.cmbLuoJi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLuoJi.FormattingEnabled = True
        Me.cmbLuoJi.Location = New System.Drawing.Point(261, 88)
        Me.cmbLuoJi.Name = "cmbLuoJi"
        Me.cmbLuoJi.Size = New System.Drawing.Size(127, 20)
        Me.cmbLuoJi.TabIndex = 51
        '
        'CoboQuitFind
        '
        Me.CoboQuitFind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CoboQuitFind.FormattingEnabled = True
        Me.CoboQuitFind.Location = New System.Drawing.Point(261, 62)
        Me.CoboQuitFind.Name = "CoboQuitFind"
        Me.CoboQuitFind.Size = New System.Drawing.Size(127, 20)
        Me.CoboQuitFind.TabIndex = 50
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "列名"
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
        Me.Ilst.Images.SetKeyName(18, "DOCL.ICO")
        Me.Ilst.Images.SetKeyName(19, "face.ico")
        Me.Ilst.Images.SetKeyName(20, "ForbidMsg.ico")
        Me.Ilst.Images.SetKeyName(21, "grouporg.ico")
        Me.Ilst.Images.SetKeyName(22, "help.ico")
        Me.Ilst.Images.SetKeyName(23, "im16.ico")
        Me.Ilst.Images.SetKeyName(24, "SearchFriend.ico")
        Me.Ilst.Images.SetKeyName(25, "TASKL.ICO")
        Me.Ilst.Images.SetKeyName(26, "SearchFriend.ico")
        Me.Ilst.Images.SetKeyName(27, "im16.ico")
        Me.Ilst.Images.SetKeyName(28, "help.ico")
        Me.Ilst.Images.SetKeyName(29, "grouporg.ico")
        Me.Ilst.Images.SetKeyName(30, "ForbidMsg.ico")
        Me.Ilst.Images.SetKeyName(31, "DOCL.ICO")
        Me.Ilst.Images.SetKeyName(32, "face.ico")
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(198, 40)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox1.TabIndex = 49
        Me.CheckBox1.Text = "启用快速查找"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(261, 114)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(127, 21)
        Me.TextBox1.TabIndex = 47
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(196, 117)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 16)
        Me.Label10.TabIndex = 48
        Me.Label10.Text = "冻结列"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(106, 361)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(45, 23)
        Me.Button2.TabIndex = 46
        Me.Button2.Text = "向下"
        '
        'Button1
        '
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Button1.Location = New System.Drawing.Point(157, 361)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(45, 23)
        Me.Button1.TabIndex = 45
        Me.Button1.Text = "向上"
        '
        'lvHead
        '
        Me.lvHead.CheckBoxes = True
        Me.lvHead.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvHead.HideSelection = False
        ListViewItem6.StateImageIndex = 0
        Me.lvHead.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem6})
        Me.lvHead.Location = New System.Drawing.Point(6, 18)
        Me.lvHead.Name = "lvHead"
        Me.lvHead.Size = New System.Drawing.Size(184, 337)
        Me.lvHead.TabIndex = 44
        Me.lvHead.UseCompatibleStateImageBehavior = False
        Me.lvHead.View = System.Windows.Forms.View.Details
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(198, 18)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox2.TabIndex = 58
        Me.CheckBox2.Text = "启用全文检索"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(245, 292)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox3.TabIndex = 59
        Me.CheckBox3.Text = "快速过滤条件"
        Me.CheckBox3.UseVisualStyleBackColor = True
        Me.CheckBox3.Visible = False
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(360, 288)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 23)
        Me.Button7.TabIndex = 60
        Me.Button7.Text = "详细设置"
        Me.Button7.UseVisualStyleBackColor = True
        Me.Button7.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(465, 431)
        Me.TabControl1.TabIndex = 61
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CheckBox4)
        Me.TabPage1.Controls.Add(Me.lvHead)
        Me.TabPage1.Controls.Add(Me.Button7)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.CheckBox3)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.CheckBox2)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Button6)
        Me.TabPage1.Controls.Add(Me.TextBox1)
        Me.TabPage1.Controls.Add(Me.Button5)
        Me.TabPage1.Controls.Add(Me.CheckBox1)
        Me.TabPage1.Controls.Add(Me.CoboQuitFind)
        Me.TabPage1.Controls.Add(Me.cmbLuoJi)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(457, 406)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "显示设置"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CSLG)
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(457, 406)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "其他设置"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CSLG
        '
        Me.CSLG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CSLG.Location = New System.Drawing.Point(3, 3)
        Me.CSLG.Name = "CSLG"
        Me.CSLG.Size = New System.Drawing.Size(451, 400)
        Me.CSLG.TabIndex = 1
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(198, 150)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(132, 16)
        Me.CheckBox4.TabIndex = 61
        Me.CheckBox4.Text = "单据编辑后自动刷新"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'FrmSetUp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 495)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Name = "FrmSetUp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmSetUp"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbLuoJi As System.Windows.Forms.ComboBox
    Friend WithEvents CoboQuitFind As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lvHead As System.Windows.Forms.ListView
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents CSLG As PelbeNor.PingTai.ListGrid.PelbeNorListGrid
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
End Class
