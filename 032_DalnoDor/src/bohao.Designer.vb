<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class bohao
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
        Me.btnNum1 = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.btnNum2 = New System.Windows.Forms.Button
        Me.btnNum3 = New System.Windows.Forms.Button
        Me.btnNum4 = New System.Windows.Forms.Button
        Me.btnNum5 = New System.Windows.Forms.Button
        Me.btnNum6 = New System.Windows.Forms.Button
        Me.btnNum7 = New System.Windows.Forms.Button
        Me.btnNum8 = New System.Windows.Forms.Button
        Me.btnNum9 = New System.Windows.Forms.Button
        Me.btnNum0 = New System.Windows.Forms.Button
        Me.btnNum10 = New System.Windows.Forms.Button
        Me.btnNum11 = New System.Windows.Forms.Button
        Me.btnOnCallout = New System.Windows.Forms.Button
        Me.btnDisOut = New System.Windows.Forms.Button
        Me.btnClear = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnNum1
        '
        Me.btnNum1.BackColor = System.Drawing.Color.LightCoral
        Me.btnNum1.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum1.Location = New System.Drawing.Point(24, 61)
        Me.btnNum1.Name = "btnNum1"
        Me.btnNum1.Size = New System.Drawing.Size(55, 40)
        Me.btnNum1.TabIndex = 0
        Me.btnNum1.Text = "1"
        Me.btnNum1.UseVisualStyleBackColor = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Font = New System.Drawing.Font("宋体", 20.0!)
        Me.TextBox1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.TextBox1.Location = New System.Drawing.Point(22, 12)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(187, 38)
        Me.TextBox1.TabIndex = 1
        '
        'btnNum2
        '
        Me.btnNum2.BackColor = System.Drawing.Color.LightCoral
        Me.btnNum2.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum2.Location = New System.Drawing.Point(155, 62)
        Me.btnNum2.Name = "btnNum2"
        Me.btnNum2.Size = New System.Drawing.Size(55, 40)
        Me.btnNum2.TabIndex = 2
        Me.btnNum2.Text = "2"
        Me.btnNum2.UseVisualStyleBackColor = False
        '
        'btnNum3
        '
        Me.btnNum3.BackColor = System.Drawing.Color.LightCoral
        Me.btnNum3.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum3.Location = New System.Drawing.Point(286, 62)
        Me.btnNum3.Name = "btnNum3"
        Me.btnNum3.Size = New System.Drawing.Size(55, 40)
        Me.btnNum3.TabIndex = 3
        Me.btnNum3.Text = "3"
        Me.btnNum3.UseVisualStyleBackColor = False
        '
        'btnNum4
        '
        Me.btnNum4.BackColor = System.Drawing.Color.Chartreuse
        Me.btnNum4.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum4.Location = New System.Drawing.Point(24, 115)
        Me.btnNum4.Name = "btnNum4"
        Me.btnNum4.Size = New System.Drawing.Size(55, 40)
        Me.btnNum4.TabIndex = 4
        Me.btnNum4.Text = "4"
        Me.btnNum4.UseVisualStyleBackColor = False
        '
        'btnNum5
        '
        Me.btnNum5.BackColor = System.Drawing.Color.Chartreuse
        Me.btnNum5.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum5.Location = New System.Drawing.Point(155, 116)
        Me.btnNum5.Name = "btnNum5"
        Me.btnNum5.Size = New System.Drawing.Size(55, 40)
        Me.btnNum5.TabIndex = 5
        Me.btnNum5.Text = "5"
        Me.btnNum5.UseVisualStyleBackColor = False
        '
        'btnNum6
        '
        Me.btnNum6.BackColor = System.Drawing.Color.Chartreuse
        Me.btnNum6.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum6.Location = New System.Drawing.Point(286, 116)
        Me.btnNum6.Name = "btnNum6"
        Me.btnNum6.Size = New System.Drawing.Size(55, 40)
        Me.btnNum6.TabIndex = 6
        Me.btnNum6.Text = "6"
        Me.btnNum6.UseVisualStyleBackColor = False
        '
        'btnNum7
        '
        Me.btnNum7.BackColor = System.Drawing.Color.Gold
        Me.btnNum7.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum7.Location = New System.Drawing.Point(24, 169)
        Me.btnNum7.Name = "btnNum7"
        Me.btnNum7.Size = New System.Drawing.Size(55, 40)
        Me.btnNum7.TabIndex = 7
        Me.btnNum7.Text = "7"
        Me.btnNum7.UseVisualStyleBackColor = False
        '
        'btnNum8
        '
        Me.btnNum8.BackColor = System.Drawing.Color.Gold
        Me.btnNum8.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum8.Location = New System.Drawing.Point(155, 170)
        Me.btnNum8.Name = "btnNum8"
        Me.btnNum8.Size = New System.Drawing.Size(55, 40)
        Me.btnNum8.TabIndex = 8
        Me.btnNum8.Text = "8"
        Me.btnNum8.UseVisualStyleBackColor = False
        '
        'btnNum9
        '
        Me.btnNum9.BackColor = System.Drawing.Color.Gold
        Me.btnNum9.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum9.Location = New System.Drawing.Point(286, 170)
        Me.btnNum9.Name = "btnNum9"
        Me.btnNum9.Size = New System.Drawing.Size(55, 40)
        Me.btnNum9.TabIndex = 9
        Me.btnNum9.Text = "9"
        Me.btnNum9.UseVisualStyleBackColor = False
        '
        'btnNum0
        '
        Me.btnNum0.BackColor = System.Drawing.Color.Cyan
        Me.btnNum0.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum0.Location = New System.Drawing.Point(155, 224)
        Me.btnNum0.Name = "btnNum0"
        Me.btnNum0.Size = New System.Drawing.Size(55, 40)
        Me.btnNum0.TabIndex = 10
        Me.btnNum0.Text = "0"
        Me.btnNum0.UseVisualStyleBackColor = False
        '
        'btnNum10
        '
        Me.btnNum10.BackColor = System.Drawing.Color.Cyan
        Me.btnNum10.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum10.Location = New System.Drawing.Point(24, 223)
        Me.btnNum10.Name = "btnNum10"
        Me.btnNum10.Size = New System.Drawing.Size(55, 40)
        Me.btnNum10.TabIndex = 11
        Me.btnNum10.Text = "*"
        Me.btnNum10.UseVisualStyleBackColor = False
        '
        'btnNum11
        '
        Me.btnNum11.BackColor = System.Drawing.Color.Cyan
        Me.btnNum11.Font = New System.Drawing.Font("楷体_GB2312", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnNum11.Location = New System.Drawing.Point(286, 224)
        Me.btnNum11.Name = "btnNum11"
        Me.btnNum11.Size = New System.Drawing.Size(55, 40)
        Me.btnNum11.TabIndex = 12
        Me.btnNum11.Text = "#"
        Me.btnNum11.UseVisualStyleBackColor = False
        '
        'btnOnCallout
        '
        Me.btnOnCallout.BackColor = System.Drawing.Color.Lime
        Me.btnOnCallout.Location = New System.Drawing.Point(215, 12)
        Me.btnOnCallout.Name = "btnOnCallout"
        Me.btnOnCallout.Size = New System.Drawing.Size(39, 38)
        Me.btnOnCallout.TabIndex = 13
        Me.btnOnCallout.Text = "拨号"
        Me.btnOnCallout.UseVisualStyleBackColor = False
        '
        'btnDisOut
        '
        Me.btnDisOut.BackColor = System.Drawing.Color.Red
        Me.btnDisOut.Location = New System.Drawing.Point(258, 12)
        Me.btnDisOut.Name = "btnDisOut"
        Me.btnDisOut.Size = New System.Drawing.Size(39, 38)
        Me.btnDisOut.TabIndex = 14
        Me.btnDisOut.Text = "挂断"
        Me.btnDisOut.UseVisualStyleBackColor = False
        '
        'btnClear
        '
        Me.btnClear.BackColor = System.Drawing.Color.Blue
        Me.btnClear.Location = New System.Drawing.Point(303, 12)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(39, 38)
        Me.btnClear.TabIndex = 15
        Me.btnClear.Text = "清除"
        Me.btnClear.UseVisualStyleBackColor = False
        '
        'bohao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.MediumSeaGreen
        Me.ClientSize = New System.Drawing.Size(367, 280)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnDisOut)
        Me.Controls.Add(Me.btnOnCallout)
        Me.Controls.Add(Me.btnNum11)
        Me.Controls.Add(Me.btnNum10)
        Me.Controls.Add(Me.btnNum0)
        Me.Controls.Add(Me.btnNum9)
        Me.Controls.Add(Me.btnNum8)
        Me.Controls.Add(Me.btnNum7)
        Me.Controls.Add(Me.btnNum6)
        Me.Controls.Add(Me.btnNum5)
        Me.Controls.Add(Me.btnNum4)
        Me.Controls.Add(Me.btnNum3)
        Me.Controls.Add(Me.btnNum2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnNum1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "bohao"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnNum1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnNum2 As System.Windows.Forms.Button
    Friend WithEvents btnNum3 As System.Windows.Forms.Button
    Friend WithEvents btnNum4 As System.Windows.Forms.Button
    Friend WithEvents btnNum5 As System.Windows.Forms.Button
    Friend WithEvents btnNum6 As System.Windows.Forms.Button
    Friend WithEvents btnNum7 As System.Windows.Forms.Button
    Friend WithEvents btnNum8 As System.Windows.Forms.Button
    Friend WithEvents btnNum9 As System.Windows.Forms.Button
    Friend WithEvents btnNum0 As System.Windows.Forms.Button
    Friend WithEvents btnNum10 As System.Windows.Forms.Button
    Friend WithEvents btnNum11 As System.Windows.Forms.Button
    Friend WithEvents btnOnCallout As System.Windows.Forms.Button
    Friend WithEvents btnDisOut As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
End Class
