<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HelpEdit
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HelpEdit))
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.TS = New System.Windows.Forms.ToolStrip
        Me.Txtbody = New System.Windows.Forms.RichTextBox
        Me.SuspendLayout()
        '
        'Ilst
        '
        Me.Ilst.ImageStream = CType(resources.GetObject("Ilst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Ilst.TransparentColor = System.Drawing.Color.Transparent
        Me.Ilst.Images.SetKeyName(0, "MessageQueuing.ico")
        Me.Ilst.Images.SetKeyName(1, "Messages.ico")
        Me.Ilst.Images.SetKeyName(2, "delete_16x.ico")
        '
        'TS
        '
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(829, 25)
        Me.TS.TabIndex = 4
        Me.TS.Text = "ToolStrip1"
        '
        'Txtbody
        '
        Me.Txtbody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Txtbody.Location = New System.Drawing.Point(0, 25)
        Me.Txtbody.Name = "Txtbody"
        Me.Txtbody.Size = New System.Drawing.Size(829, 397)
        Me.Txtbody.TabIndex = 5
        Me.Txtbody.Text = ""
        '
        'HelpEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(829, 422)
        Me.Controls.Add(Me.Txtbody)
        Me.Controls.Add(Me.TS)
        Me.Name = "HelpEdit"
        Me.Text = "HelpEdit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
    Friend WithEvents TS As System.Windows.Forms.ToolStrip
    Friend WithEvents Txtbody As System.Windows.Forms.RichTextBox
End Class
