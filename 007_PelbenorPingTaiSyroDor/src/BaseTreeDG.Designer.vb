<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseTreeDG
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
        Me.TreeDg = New Pelbenor.PingTai.SyroDor.TreeDgCtl()
        Me.TS = New System.Windows.Forms.ToolStrip()
        Me.SuspendLayout()
        '
        'TreeDg
        '
        Me.TreeDg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeDg.Location = New System.Drawing.Point(0, 38)
        Me.TreeDg.Name = "TreeDg"
        Me.TreeDg.Size = New System.Drawing.Size(790, 352)
        Me.TreeDg.TabIndex = 0
        '
        'TS
        '
        Me.TS.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TS.ImageScalingSize = New System.Drawing.Size(16, 13)
        Me.TS.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(790, 25)
        Me.TS.TabIndex = 3
        Me.TS.Text = "ToolStrip1"
        '
        'BaseTreeDG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 392)
        Me.Controls.Add(Me.TS)
        Me.Controls.Add(Me.TreeDg)
        Me.Name = "BaseTreeDG"
        Me.Text = "BaseTreeDG"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TreeDg As Pelbenor.PingTai.SyroDor.TreeDgCtl
    Public WithEvents TS As System.Windows.Forms.ToolStrip
End Class
