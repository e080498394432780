<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Formula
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
        Me.components = New System.ComponentModel.Container
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.DGField = New Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
        Me.Lg = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Button9 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.DG = New Pelbenor.PingTai.DataGridEdit.GalriFen
        Me.Button12 = New System.Windows.Forms.Button
        Me.DGFieldEvent = New Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
        Me.Label5 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        CType(Me.DGField, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGFieldEvent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(967, 35)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 22)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "加"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(967, 63)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 22)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "减"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(967, 91)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 22)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "乘"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(967, 119)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 22)
        Me.Button4.TabIndex = 5
        Me.Button4.Text = "除"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(182, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "结果字段"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(802, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "计算字段"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(186, 289)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(602, 224)
        Me.TextBox1.TabIndex = 8
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(886, 490)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "保存"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(967, 490)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(75, 23)
        Me.Button6.TabIndex = 10
        Me.Button6.Text = "取消"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(804, 490)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 23)
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "检测"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(967, 147)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(75, 22)
        Me.Button8.TabIndex = 12
        Me.Button8.Text = "括号"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'DGField
        '
        Me.DGField.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGField.Location = New System.Drawing.Point(794, 28)
        Me.DGField.m_DataTable = Nothing
        Me.DGField.m_DataView = Nothing
        Me.DGField.m_DokHeadCol = Nothing
        Me.DGField.Name = "DGField"
        Me.DGField.RowTemplate.Height = 23
        Me.DGField.Size = New System.Drawing.Size(167, 456)
        Me.DGField.TabIndex = 19
        '
        'Lg
        '
        Me.Lg.Location = New System.Drawing.Point(348, 264)
        Me.Lg.Name = "Lg"
        Me.Lg.Size = New System.Drawing.Size(440, 17)
        Me.Lg.TabIndex = 20
        Me.Lg.Text = "注意：公式计算过程中如果遇到除0的错误，计算结果将返回0，不另外提示"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(246, 264)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 12)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "label3"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(967, 205)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 22)
        Me.Button9.TabIndex = 23
        Me.Button9.Text = "IF"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(200, 264)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 12)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "公式:"
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(967, 233)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(75, 22)
        Me.Button10.TabIndex = 25
        Me.Button10.Text = "结果等于"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(967, 261)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(75, 22)
        Me.Button11.TabIndex = 26
        Me.Button11.Text = "提示"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'DG
        '
        Me.DG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DG.Location = New System.Drawing.Point(184, 28)
        Me.DG.m_DataTable = Nothing
        Me.DG.m_DataView = Nothing
        Me.DG.m_DokHeadCol = Nothing
        Me.DG.Name = "DG"
        Me.DG.RowTemplate.Height = 23
        Me.DG.Size = New System.Drawing.Size(604, 227)
        Me.DG.TabIndex = 21
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(971, 415)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(75, 22)
        Me.Button12.TabIndex = 27
        Me.Button12.Text = "IF帮助"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'DGFieldEvent
        '
        Me.DGFieldEvent.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGFieldEvent.Location = New System.Drawing.Point(13, 28)
        Me.DGFieldEvent.m_DataTable = Nothing
        Me.DGFieldEvent.m_DataView = Nothing
        Me.DGFieldEvent.m_DokHeadCol = Nothing
        Me.DGFieldEvent.Name = "DGFieldEvent"
        Me.DGFieldEvent.RowTemplate.Height = 23
        Me.DGFieldEvent.Size = New System.Drawing.Size(167, 456)
        Me.DGFieldEvent.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 12)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "触发计算字段"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(14, 497)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(120, 16)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "紧显示有公式字段"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Formula
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1072, 531)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.DGFieldEvent)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DG)
        Me.Controls.Add(Me.Lg)
        Me.Controls.Add(Me.DGField)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Formula"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Formula"
        CType(Me.DGField, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGFieldEvent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents DGField As Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
    Friend WithEvents Lg As System.Windows.Forms.Label
    Friend WithEvents DG As Pelbenor.PingTai.DataGridEdit.GalriFen
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents DGFieldEvent As Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
End Class
