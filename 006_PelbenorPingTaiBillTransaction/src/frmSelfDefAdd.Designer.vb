Partial Public Class frmSelfDefAdd
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelfDefAdd))
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.TB = New System.Windows.Forms.ToolBar
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton8 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ComboFieldType = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TxtColName = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TxtHeadText = New System.Windows.Forms.TextBox
        Me.ComboColDataType = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmbDataFormat = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.CheckBox10 = New System.Windows.Forms.CheckBox
        Me.CheckBox9 = New System.Windows.Forms.CheckBox
        Me.CheckBox8 = New System.Windows.Forms.CheckBox
        Me.CheckVisibleEdit = New System.Windows.Forms.CheckBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TxtSelFieldName = New System.Windows.Forms.TextBox
        Me.TxtSelItemCls = New System.Windows.Forms.TextBox
        Me.CheckBox11 = New System.Windows.Forms.CheckBox
        Me.TextBoxSelbill = New System.Windows.Forms.TextBox
        Me.ButtonSelbill = New System.Windows.Forms.Button
        Me.RadioSelBill = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.Label8 = New System.Windows.Forms.Label
        Me.CheckBoxSave = New System.Windows.Forms.CheckBox
        Me.CheckVisible = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.RT = New System.Windows.Forms.RichTextBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.DDG = New Pelbenor.PingTai.DataGridEdit.GalriFen
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.DG = New System.Windows.Forms.DataGridView
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ComboBox7 = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.ComboBox6 = New System.Windows.Forms.ComboBox
        Me.ComboBox5 = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ComboBox4 = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.DDG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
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
        '
        'TB
        '
        Me.TB.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.TB.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolBarButton1, Me.ToolBarButton2, Me.ToolBarButton3, Me.ToolBarButton4, Me.ToolBarButton8, Me.ToolBarButton5, Me.ToolBarButton6, Me.ToolBarButton7})
        Me.TB.DropDownArrows = True
        Me.TB.ImageList = Me.Ilst
        Me.TB.Location = New System.Drawing.Point(0, 0)
        Me.TB.Name = "TB"
        Me.TB.ShowToolTips = True
        Me.TB.Size = New System.Drawing.Size(1082, 41)
        Me.TB.TabIndex = 7
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 0
        Me.ToolBarButton1.Name = "ToolBarButton1"
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        Me.ToolBarButton1.Text = "系统"
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.ImageIndex = 13
        Me.ToolBarButton2.Name = "ToolBarButton2"
        Me.ToolBarButton2.Text = "新增"
        '
        'ToolBarButton3
        '
        Me.ToolBarButton3.ImageIndex = 11
        Me.ToolBarButton3.Name = "ToolBarButton3"
        Me.ToolBarButton3.Text = "保存"
        '
        'ToolBarButton4
        '
        Me.ToolBarButton4.ImageIndex = 14
        Me.ToolBarButton4.Name = "ToolBarButton4"
        Me.ToolBarButton4.Text = "删除"
        Me.ToolBarButton4.Visible = False
        '
        'ToolBarButton8
        '
        Me.ToolBarButton8.ImageIndex = 10
        Me.ToolBarButton8.Name = "ToolBarButton8"
        Me.ToolBarButton8.Text = "设置"
        Me.ToolBarButton8.Visible = False
        '
        'ToolBarButton5
        '
        Me.ToolBarButton5.ImageIndex = 16
        Me.ToolBarButton5.Name = "ToolBarButton5"
        Me.ToolBarButton5.Text = "打印"
        Me.ToolBarButton5.Visible = False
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
        Me.ToolBarButton7.Text = "退出"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ComboFieldType)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.TxtColName)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.TextBox4)
        Me.GroupBox1.Controls.Add(Me.TxtHeadText)
        Me.GroupBox1.Controls.Add(Me.ComboColDataType)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 52)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(526, 66)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "字段定义"
        '
        'ComboFieldType
        '
        Me.ComboFieldType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFieldType.Location = New System.Drawing.Point(399, 40)
        Me.ComboFieldType.Name = "ComboFieldType"
        Me.ComboFieldType.Size = New System.Drawing.Size(121, 20)
        Me.ComboFieldType.TabIndex = 71
        Me.ComboFieldType.Visible = False
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(336, 43)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 17)
        Me.Label14.TabIndex = 70
        Me.Label14.Text = "保留字段"
        Me.Label14.Visible = False
        '
        'TxtColName
        '
        Me.TxtColName.Location = New System.Drawing.Point(287, 14)
        Me.TxtColName.Name = "TxtColName"
        Me.TxtColName.Size = New System.Drawing.Size(121, 21)
        Me.TxtColName.TabIndex = 59
        Me.TxtColName.Text = "TextBox5"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 18)
        Me.Label5.TabIndex = 58
        Me.Label5.Text = "字段名称"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(200, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 18)
        Me.Label2.TabIndex = 56
        Me.Label2.Text = "字段长度"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(261, 39)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(69, 21)
        Me.TextBox4.TabIndex = 55
        Me.TextBox4.Text = "100"
        '
        'TxtHeadText
        '
        Me.TxtHeadText.Location = New System.Drawing.Point(73, 14)
        Me.TxtHeadText.Name = "TxtHeadText"
        Me.TxtHeadText.Size = New System.Drawing.Size(121, 21)
        Me.TxtHeadText.TabIndex = 48
        Me.TxtHeadText.Text = "TextBox1"
        '
        'ComboColDataType
        '
        Me.ComboColDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboColDataType.Location = New System.Drawing.Point(73, 40)
        Me.ComboColDataType.Name = "ComboColDataType"
        Me.ComboColDataType.Size = New System.Drawing.Size(121, 20)
        Me.ComboColDataType.TabIndex = 54
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 16)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "字段类型"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(200, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 16)
        Me.Label1.TabIndex = 47
        Me.Label1.Text = "数据库表字段"
        '
        'CmbDataFormat
        '
        Me.CmbDataFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDataFormat.Items.AddRange(New Object() {"年-月-日", "年-月", "年"})
        Me.CmbDataFormat.Location = New System.Drawing.Point(71, 14)
        Me.CmbDataFormat.Name = "CmbDataFormat"
        Me.CmbDataFormat.Size = New System.Drawing.Size(121, 20)
        Me.CmbDataFormat.TabIndex = 74
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(4, 17)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(72, 16)
        Me.Label15.TabIndex = 73
        Me.Label15.Text = "日期格式"
        '
        'CheckBox10
        '
        Me.CheckBox10.Enabled = False
        Me.CheckBox10.Location = New System.Drawing.Point(357, 67)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(86, 21)
        Me.CheckBox10.TabIndex = 72
        Me.CheckBox10.Text = "显示为名称"
        '
        'CheckBox9
        '
        Me.CheckBox9.Location = New System.Drawing.Point(125, 64)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(85, 22)
        Me.CheckBox9.TabIndex = 69
        Me.CheckBox9.Text = "勾选方式"
        '
        'CheckBox8
        '
        Me.CheckBox8.Location = New System.Drawing.Point(125, 85)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(104, 24)
        Me.CheckBox8.TabIndex = 68
        Me.CheckBox8.Text = "下拉方式编辑"
        '
        'CheckVisibleEdit
        '
        Me.CheckVisibleEdit.Location = New System.Drawing.Point(125, 41)
        Me.CheckVisibleEdit.Name = "CheckVisibleEdit"
        Me.CheckVisibleEdit.Size = New System.Drawing.Size(104, 24)
        Me.CheckVisibleEdit.TabIndex = 67
        Me.CheckVisibleEdit.Text = "编辑可见"
        '
        'CheckBox6
        '
        Me.CheckBox6.Enabled = False
        Me.CheckBox6.Location = New System.Drawing.Point(235, 44)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(116, 24)
        Me.CheckBox6.TabIndex = 66
        Me.CheckBox6.Text = "显示于过滤界面"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(6, 89)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(78, 20)
        Me.CheckBox1.TabIndex = 57
        Me.CheckBox1.Text = "需要汇总"
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(235, 66)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(89, 21)
        Me.CheckBox5.TabIndex = 65
        Me.CheckBox5.Text = "必须录入"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TxtSelFieldName)
        Me.GroupBox2.Controls.Add(Me.TxtSelItemCls)
        Me.GroupBox2.Controls.Add(Me.TextBoxSelbill)
        Me.GroupBox2.Controls.Add(Me.ButtonSelbill)
        Me.GroupBox2.Controls.Add(Me.RadioSelBill)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(534, 52)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(524, 66)
        Me.GroupBox2.TabIndex = 64
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "选择关联"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(256, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 16)
        Me.Label6.TabIndex = 47
        Me.Label6.Text = "TEMPID"
        '
        'TxtSelFieldName
        '
        Me.TxtSelFieldName.Location = New System.Drawing.Point(295, 14)
        Me.TxtSelFieldName.Name = "TxtSelFieldName"
        Me.TxtSelFieldName.ReadOnly = True
        Me.TxtSelFieldName.Size = New System.Drawing.Size(119, 21)
        Me.TxtSelFieldName.TabIndex = 46
        '
        'TxtSelItemCls
        '
        Me.TxtSelItemCls.Location = New System.Drawing.Point(142, 14)
        Me.TxtSelItemCls.Name = "TxtSelItemCls"
        Me.TxtSelItemCls.ReadOnly = True
        Me.TxtSelItemCls.Size = New System.Drawing.Size(108, 21)
        Me.TxtSelItemCls.TabIndex = 45
        '
        'CheckBox11
        '
        Me.CheckBox11.Enabled = False
        Me.CheckBox11.Location = New System.Drawing.Point(235, 86)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(101, 23)
        Me.CheckBox11.TabIndex = 44
        Me.CheckBox11.Text = "启用拼音输入"
        '
        'TextBoxSelbill
        '
        Me.TextBoxSelbill.Enabled = False
        Me.TextBoxSelbill.Location = New System.Drawing.Point(312, 42)
        Me.TextBoxSelbill.Name = "TextBoxSelbill"
        Me.TextBoxSelbill.Size = New System.Drawing.Size(101, 21)
        Me.TextBoxSelbill.TabIndex = 43
        '
        'ButtonSelbill
        '
        Me.ButtonSelbill.Location = New System.Drawing.Point(142, 38)
        Me.ButtonSelbill.Name = "ButtonSelbill"
        Me.ButtonSelbill.Size = New System.Drawing.Size(107, 23)
        Me.ButtonSelbill.TabIndex = 42
        Me.ButtonSelbill.Text = "数据关联"
        Me.ButtonSelbill.UseVisualStyleBackColor = True
        '
        'RadioSelBill
        '
        Me.RadioSelBill.AutoSize = True
        Me.RadioSelBill.Location = New System.Drawing.Point(6, 40)
        Me.RadioSelBill.Name = "RadioSelBill"
        Me.RadioSelBill.Size = New System.Drawing.Size(71, 16)
        Me.RadioSelBill.TabIndex = 39
        Me.RadioSelBill.TabStop = True
        Me.RadioSelBill.Text = "单据关联"
        Me.RadioSelBill.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(5, 15)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(131, 16)
        Me.RadioButton1.TabIndex = 38
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "基础资料(双击选择)"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(256, 17)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 16)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "字段"
        '
        'CheckBoxSave
        '
        Me.CheckBoxSave.Location = New System.Drawing.Point(357, 45)
        Me.CheckBoxSave.Name = "CheckBoxSave"
        Me.CheckBoxSave.Size = New System.Drawing.Size(104, 22)
        Me.CheckBoxSave.TabIndex = 62
        Me.CheckBoxSave.Text = "需要保存"
        '
        'CheckVisible
        '
        Me.CheckVisible.Location = New System.Drawing.Point(6, 44)
        Me.CheckVisible.Name = "CheckVisible"
        Me.CheckVisible.Size = New System.Drawing.Size(104, 24)
        Me.CheckVisible.TabIndex = 61
        Me.CheckVisible.Text = "查询可见"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(6, 64)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(104, 24)
        Me.CheckBox2.TabIndex = 60
        Me.CheckBox2.Text = "只读"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(444, 14)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(69, 21)
        Me.TextBox3.TabIndex = 52
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(254, 14)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(121, 21)
        Me.TextBox2.TabIndex = 50
        Me.TextBox2.Text = "TextBox2"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(198, 17)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(50, 15)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "默认值"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(384, 17)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 18)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "小数位数"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.RT)
        Me.GroupBox4.Location = New System.Drawing.Point(2, 253)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(526, 278)
        Me.GroupBox4.TabIndex = 9
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "帮助"
        '
        'RT
        '
        Me.RT.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.RT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RT.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.RT.Location = New System.Drawing.Point(3, 17)
        Me.RT.Name = "RT"
        Me.RT.ReadOnly = True
        Me.RT.Size = New System.Drawing.Size(520, 258)
        Me.RT.TabIndex = 1
        Me.RT.Text = ""
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.DDG)
        Me.GroupBox5.Location = New System.Drawing.Point(534, 356)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(524, 200)
        Me.GroupBox5.TabIndex = 10
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "高级属性"
        '
        'DDG
        '
        Me.DDG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DDG.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DDG.Location = New System.Drawing.Point(3, 17)
        Me.DDG.m_DataTable = Nothing
        Me.DDG.m_DataView = Nothing
        Me.DDG.m_DokHeadCol = Nothing
        Me.DDG.Name = "DDG"
        Me.DDG.RowTemplate.Height = 23
        Me.DDG.Size = New System.Drawing.Size(518, 180)
        Me.DDG.TabIndex = 16
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button4)
        Me.GroupBox3.Controls.Add(Me.DG)
        Me.GroupBox3.Controls.Add(Me.Button2)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.ComboBox7)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.ComboBox6)
        Me.GroupBox3.Controls.Add(Me.ComboBox5)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.ComboBox4)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Location = New System.Drawing.Point(534, 121)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(524, 229)
        Me.GroupBox3.TabIndex = 64
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "公式计算"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(423, 120)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(64, 23)
        Me.Button4.TabIndex = 44
        Me.Button4.Text = "高级公式"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'DG
        '
        Me.DG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG.Location = New System.Drawing.Point(10, 62)
        Me.DG.Name = "DG"
        Me.DG.RowTemplate.Height = 23
        Me.DG.Size = New System.Drawing.Size(405, 161)
        Me.DG.TabIndex = 43
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(423, 91)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(64, 23)
        Me.Button2.TabIndex = 42
        Me.Button2.Text = "删除公式"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(423, 62)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(64, 23)
        Me.Button1.TabIndex = 41
        Me.Button1.Text = "确定公式"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ComboBox7
        '
        Me.ComboBox7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox7.Location = New System.Drawing.Point(308, 36)
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.Size = New System.Drawing.Size(107, 20)
        Me.ComboBox7.TabIndex = 39
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(306, 17)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 16)
        Me.Label12.TabIndex = 38
        Me.Label12.Text = "计算字段"
        '
        'ComboBox6
        '
        Me.ComboBox6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox6.Location = New System.Drawing.Point(256, 36)
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.Size = New System.Drawing.Size(44, 20)
        Me.ComboBox6.TabIndex = 37
        '
        'ComboBox5
        '
        Me.ComboBox5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox5.Location = New System.Drawing.Point(143, 36)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(107, 20)
        Me.ComboBox5.TabIndex = 36
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(141, 17)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(72, 16)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "计算字段"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(125, 36)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(23, 16)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "＝"
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.Location = New System.Drawing.Point(12, 36)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(107, 20)
        Me.ComboBox4.TabIndex = 33
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(10, 17)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 16)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "结果字段"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Controls.Add(Me.CmbDataFormat)
        Me.GroupBox6.Controls.Add(Me.TextBox3)
        Me.GroupBox6.Controls.Add(Me.CheckBox11)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Controls.Add(Me.Label7)
        Me.GroupBox6.Controls.Add(Me.CheckBox10)
        Me.GroupBox6.Controls.Add(Me.TextBox2)
        Me.GroupBox6.Controls.Add(Me.CheckBox9)
        Me.GroupBox6.Controls.Add(Me.CheckVisible)
        Me.GroupBox6.Controls.Add(Me.CheckBox8)
        Me.GroupBox6.Controls.Add(Me.CheckBox1)
        Me.GroupBox6.Controls.Add(Me.CheckVisibleEdit)
        Me.GroupBox6.Controls.Add(Me.CheckBox2)
        Me.GroupBox6.Controls.Add(Me.CheckBoxSave)
        Me.GroupBox6.Controls.Add(Me.CheckBox5)
        Me.GroupBox6.Controls.Add(Me.CheckBox6)
        Me.GroupBox6.Location = New System.Drawing.Point(2, 121)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(526, 119)
        Me.GroupBox6.TabIndex = 75
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "字段属性"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(8, 537)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(120, 16)
        Me.CheckBox3.TabIndex = 76
        Me.CheckBox3.Text = "显示高级功能选项"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'frmSelfDefAdd
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(1082, 558)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelfDefAdd"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSelfDefAdd"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        CType(Me.DDG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ' Objects InitializeComponent creates that no piece of the class declared.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents TB As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton6 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton7 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton8 As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents RT As System.Windows.Forms.RichTextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button

End Class
