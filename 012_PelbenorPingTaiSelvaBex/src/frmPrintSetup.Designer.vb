Imports Pelbenor.PingTai.PelbeNorPublicEnum
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Ilst As System.Windows.Forms.ImageList

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSetup))
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("abc")
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.lvHead = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CoboQuitFind = New System.Windows.Forms.ComboBox
        Me.cmbLuoJi = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.SuspendLayout()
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
        'lvHead
        '
        Me.lvHead.CheckBoxes = True
        Me.lvHead.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvHead.HideSelection = False
        ListViewItem1.StateImageIndex = 0
        Me.lvHead.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.lvHead.Location = New System.Drawing.Point(6, 12)
        Me.lvHead.Name = "lvHead"
        Me.lvHead.Size = New System.Drawing.Size(184, 337)
        Me.lvHead.TabIndex = 26
        Me.lvHead.UseCompatibleStateImageBehavior = False
        Me.lvHead.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "列名"
        '
        'Button1
        '
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Button1.Location = New System.Drawing.Point(157, 355)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(45, 23)
        Me.Button1.TabIndex = 27
        Me.Button1.Text = "向上"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(106, 355)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(45, 23)
        Me.Button2.TabIndex = 28
        Me.Button2.Text = "向下"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(261, 91)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(127, 21)
        Me.TextBox1.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(196, 94)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 16)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "冻结列"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(198, 12)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox1.TabIndex = 35
        Me.CheckBox1.Text = "启用快速查找"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CoboQuitFind
        '
        Me.CoboQuitFind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CoboQuitFind.FormattingEnabled = True
        Me.CoboQuitFind.Location = New System.Drawing.Point(261, 34)
        Me.CoboQuitFind.Name = "CoboQuitFind"
        Me.CoboQuitFind.Size = New System.Drawing.Size(127, 20)
        Me.CoboQuitFind.TabIndex = 36
        '
        'cmbLuoJi
        '
        Me.cmbLuoJi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLuoJi.FormattingEnabled = True
        Me.cmbLuoJi.Location = New System.Drawing.Point(261, 60)
        Me.cmbLuoJi.Name = "cmbLuoJi"
        Me.cmbLuoJi.Size = New System.Drawing.Size(127, 20)
        Me.cmbLuoJi.TabIndex = 37
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(196, 37)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(59, 16)
        Me.Label11.TabIndex = 38
        Me.Label11.Text = "查找字段"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(196, 63)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(59, 16)
        Me.Label12.TabIndex = 39
        Me.Label12.Text = "逻辑关系"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(248, 380)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 40
        Me.Button3.Text = "确定"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(329, 380)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 41
        Me.Button4.Text = "取消"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(6, 355)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(45, 23)
        Me.Button5.TabIndex = 42
        Me.Button5.Text = "全选"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(55, 355)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(45, 23)
        Me.Button6.TabIndex = 43
        Me.Button6.Text = "全清"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'frmPrintSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(414, 415)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.cmbLuoJi)
        Me.Controls.Add(Me.CoboQuitFind)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lvHead)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmPrintSetup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvHead As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CoboQuitFind As System.Windows.Forms.ComboBox
    Friend WithEvents cmbLuoJi As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
End Class
