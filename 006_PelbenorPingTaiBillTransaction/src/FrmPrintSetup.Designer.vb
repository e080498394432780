<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSetup
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblInsert As System.Windows.Forms.Label
    Friend WithEvents lblMailTitle As System.Windows.Forms.Label
    Friend WithEvents lblSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblHead As System.Windows.Forms.Label
    Friend WithEvents lblFond As System.Windows.Forms.Label
    Friend WithEvents lblInsert2 As System.Windows.Forms.Label
    Friend WithEvents lblInsert1 As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("abc")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintSetup))
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblInsert1 = New System.Windows.Forms.Label
        Me.lblInsert2 = New System.Windows.Forms.Label
        Me.lblFond = New System.Windows.Forms.Label
        Me.lblHead = New System.Windows.Forms.Label
        Me.lblSubTitle = New System.Windows.Forms.Label
        Me.lblMailTitle = New System.Windows.Forms.Label
        Me.lblInsert = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.lvHead = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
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
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblInsert1)
        Me.GroupBox1.Controls.Add(Me.lblInsert2)
        Me.GroupBox1.Controls.Add(Me.lblFond)
        Me.GroupBox1.Controls.Add(Me.lblHead)
        Me.GroupBox1.Controls.Add(Me.lblSubTitle)
        Me.GroupBox1.Controls.Add(Me.lblMailTitle)
        Me.GroupBox1.Controls.Add(Me.lblInsert)
        Me.GroupBox1.Location = New System.Drawing.Point(388, 58)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(172, 232)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'lblInsert1
        '
        Me.lblInsert1.Location = New System.Drawing.Point(58, 198)
        Me.lblInsert1.Name = "lblInsert1"
        Me.lblInsert1.Size = New System.Drawing.Size(100, 23)
        Me.lblInsert1.TabIndex = 6
        Me.lblInsert1.Text = "Label8"
        '
        'lblInsert2
        '
        Me.lblInsert2.Location = New System.Drawing.Point(10, 190)
        Me.lblInsert2.Name = "lblInsert2"
        Me.lblInsert2.Size = New System.Drawing.Size(100, 23)
        Me.lblInsert2.TabIndex = 5
        Me.lblInsert2.Text = "Label8"
        '
        'lblFond
        '
        Me.lblFond.Location = New System.Drawing.Point(30, 162)
        Me.lblFond.Name = "lblFond"
        Me.lblFond.Size = New System.Drawing.Size(100, 23)
        Me.lblFond.TabIndex = 4
        Me.lblFond.Text = "Label8"
        '
        'lblHead
        '
        Me.lblHead.Location = New System.Drawing.Point(24, 130)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(100, 23)
        Me.lblHead.TabIndex = 3
        Me.lblHead.Text = "Label8"
        '
        'lblSubTitle
        '
        Me.lblSubTitle.Location = New System.Drawing.Point(22, 94)
        Me.lblSubTitle.Name = "lblSubTitle"
        Me.lblSubTitle.Size = New System.Drawing.Size(100, 23)
        Me.lblSubTitle.TabIndex = 2
        Me.lblSubTitle.Text = "Label8"
        '
        'lblMailTitle
        '
        Me.lblMailTitle.Location = New System.Drawing.Point(24, 60)
        Me.lblMailTitle.Name = "lblMailTitle"
        Me.lblMailTitle.Size = New System.Drawing.Size(100, 23)
        Me.lblMailTitle.TabIndex = 1
        Me.lblMailTitle.Text = "Label8"
        '
        'lblInsert
        '
        Me.lblInsert.Location = New System.Drawing.Point(24, 28)
        Me.lblInsert.Name = "lblInsert"
        Me.lblInsert.Size = New System.Drawing.Size(100, 23)
        Me.lblInsert.TabIndex = 0
        Me.lblInsert.Text = "Label8"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(0, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 401)
        Me.Splitter1.TabIndex = 25
        Me.Splitter1.TabStop = False
        '
        'lvHead
        '
        Me.lvHead.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvHead.HideSelection = False
        ListViewItem1.StateImageIndex = 0
        Me.lvHead.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.lvHead.Location = New System.Drawing.Point(10, 12)
        Me.lvHead.Name = "lvHead"
        Me.lvHead.Size = New System.Drawing.Size(205, 377)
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
        Me.Button1.Location = New System.Drawing.Point(221, 23)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(22, 34)
        Me.Button1.TabIndex = 27
        Me.Button1.Text = "向上"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(221, 57)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(22, 34)
        Me.Button2.TabIndex = 28
        Me.Button2.Text = "向下"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(270, 23)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 29
        Me.Button3.Text = "确定"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(270, 63)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 30
        Me.Button4.Text = "退出"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'frmPrintSetup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(357, 401)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lvHead)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrintSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmPrintSetup"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvHead As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
