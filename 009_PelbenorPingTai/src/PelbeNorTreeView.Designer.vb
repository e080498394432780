Namespace PelbeNorDataView
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PelbeNorTreeView
    Inherits System.Windows.Forms.UserControl

    'Usercontrol 重写 Dispose，以清理组件列表。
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
        Me.TV = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'TV
        '
        Me.TV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TV.FullRowSelect = True
        Me.TV.HideSelection = False
        Me.TV.Location = New System.Drawing.Point(0, 0)
        Me.TV.Name = "TV"
        Me.TV.Size = New System.Drawing.Size(150, 150)
        Me.TV.TabIndex = 22
        '
        'PelbeNorTreeView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TV)
        Me.Name = "PelbeNorTreeView"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents TV As System.Windows.Forms.TreeView

End Class
End Namespace
