<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRight
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents TB As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents TVUser As System.Windows.Forms.TreeView
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ToolBarButton10 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton9 As System.Windows.Forms.ToolBarButton
    Friend WithEvents TVRight As System.Windows.Forms.TreeView
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRight))
        Me.TVUser = New System.Windows.Forms.TreeView
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.TB = New System.Windows.Forms.ToolBar
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton10 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton9 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton8 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.TVRight = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'TVUser
        '
        Me.TVUser.Dock = System.Windows.Forms.DockStyle.Left
        Me.TVUser.FullRowSelect = True
        Me.TVUser.ImageIndex = 17
        Me.TVUser.ImageList = Me.Ilst
        Me.TVUser.Location = New System.Drawing.Point(0, 41)
        Me.TVUser.Name = "TVUser"
        Me.TVUser.SelectedImageIndex = 0
        Me.TVUser.Size = New System.Drawing.Size(188, 584)
        Me.TVUser.TabIndex = 0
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
        '
        'TB
        '
        Me.TB.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.TB.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton1, Me.ToolBarButton3, Me.ToolBarButton4, Me.ToolBarButton10, Me.ToolBarButton9, Me.ToolBarButton5, Me.ToolBarButton2, Me.ToolBarButton8, Me.ToolBarButton6, Me.ToolBarButton7})
        Me.TB.DropDownArrows = True
        Me.TB.ImageList = Me.Ilst
        Me.TB.Location = New System.Drawing.Point(0, 0)
        Me.TB.Name = "TB"
        Me.TB.ShowToolTips = True
        Me.TB.Size = New System.Drawing.Size(755, 41)
        Me.TB.TabIndex = 6
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 0
        Me.ToolBarButton1.Name = "ToolBarButton1"
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.ToolBarButton1.Text = "系统"
        '
        'ToolBarButton3
        '
        Me.ToolBarButton3.ImageIndex = 2
        Me.ToolBarButton3.Name = "ToolBarButton3"
        Me.ToolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBarButton3.Tag = "User"
        Me.ToolBarButton3.Text = "用户"
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.ImageIndex = 12
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBarButton4.Tag = "JiaoSe"
        Me.ToolBarButton4.Text = "角色"
        '
        'ToolBarButton10
        '
        Me.ToolBarButton10.ImageIndex = 9
        Me.ToolBarButton10.Name = "ToolBarButton10"
        Me.ToolBarButton10.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton9
        '
        Me.ToolBarButton9.ImageIndex = 9
        Me.ToolBarButton9.Name = "ToolBarButton9"
        Me.ToolBarButton9.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ToolBarButton9.Tag = "GaoJi"
        Me.ToolBarButton9.Text = "高级"
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.ImageIndex = 16
        Me.ToolBarButton5.Name = "ToolBarButton5"
        Me.ToolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.ToolBarButton5.Text = "打印"
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.ImageIndex = 13
        Me.ToolBarButton2.Name = "ToolBarButton2"
        Me.ToolBarButton2.Tag = "DataRight"
        Me.ToolBarButton2.Text = "列授权"
        '
        'ToolBarButton8
        '
        Me.ToolBarButton8.ImageIndex = 13
        Me.ToolBarButton8.Name = "ToolBarButton8"
        Me.ToolBarButton8.Tag = "DataRightRow"
        Me.ToolBarButton8.Text = "行授权"
        '
        'ToolBarButton6
        '
        Me.ToolBarButton6.Name = "ToolBarButton6"
        Me.ToolBarButton6.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'ToolBarButton7
        '
        Me.ToolBarButton7.ImageIndex = 17
        Me.ToolBarButton7.Name = "ToolBarButton7"
        Me.ToolBarButton7.Tag = "Exit"
        Me.ToolBarButton7.Text = "退出"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(188, 41)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 584)
        Me.Splitter1.TabIndex = 7
        Me.Splitter1.TabStop = False
        '
        'TVRight
        '
        Me.TVRight.CheckBoxes = True
        Me.TVRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TVRight.ImageIndex = 6
        Me.TVRight.ImageList = Me.Ilst
        Me.TVRight.Location = New System.Drawing.Point(191, 41)
        Me.TVRight.Name = "TVRight"
        Me.TVRight.SelectedImageIndex = 6
        Me.TVRight.Size = New System.Drawing.Size(564, 584)
        Me.TVRight.TabIndex = 8
        '
        'frmRight
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(755, 625)
        Me.Controls.Add(Me.TVRight)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.TVUser)
        Me.Controls.Add(Me.TB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmRight"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmRight"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
