<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BaseForm))
        Me.TS = New System.Windows.Forms.ToolStrip()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Ilst = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'TS
        '
        Me.TS.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TS.ImageScalingSize = New System.Drawing.Size(16, 13)
        Me.TS.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.TS.Location = New System.Drawing.Point(0, 0)
        Me.TS.Name = "TS"
        Me.TS.Size = New System.Drawing.Size(877, 25)
        Me.TS.TabIndex = 2
        Me.TS.Text = "ToolStrip1"
        '
        'Ilst
        '
        Me.Ilst.ImageStream = CType(resources.GetObject("Ilst.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Ilst.TransparentColor = System.Drawing.Color.Transparent
        Me.Ilst.Images.SetKeyName(0, "Copy")
        Me.Ilst.Images.SetKeyName(1, "PrintPreView")
        Me.Ilst.Images.SetKeyName(2, "Edit")
        Me.Ilst.Images.SetKeyName(3, "")
        Me.Ilst.Images.SetKeyName(4, "")
        Me.Ilst.Images.SetKeyName(5, "Setup")
        Me.Ilst.Images.SetKeyName(6, "Reflesh")
        Me.Ilst.Images.SetKeyName(7, "Filter")
        Me.Ilst.Images.SetKeyName(8, "UnClosed")
        Me.Ilst.Images.SetKeyName(9, "Import")
        Me.Ilst.Images.SetKeyName(10, "AddRow")
        Me.Ilst.Images.SetKeyName(11, "Save")
        Me.Ilst.Images.SetKeyName(12, "AddGroup")
        Me.Ilst.Images.SetKeyName(13, "Add")
        Me.Ilst.Images.SetKeyName(14, "Delete")
        Me.Ilst.Images.SetKeyName(15, "Find")
        Me.Ilst.Images.SetKeyName(16, "Print")
        Me.Ilst.Images.SetKeyName(17, "EditGroup")
        Me.Ilst.Images.SetKeyName(18, "")
        Me.Ilst.Images.SetKeyName(19, "Use")
        Me.Ilst.Images.SetKeyName(20, "UnUse")
        Me.Ilst.Images.SetKeyName(21, "")
        Me.Ilst.Images.SetKeyName(22, "")
        Me.Ilst.Images.SetKeyName(23, "DelGroup")
        Me.Ilst.Images.SetKeyName(24, "")
        Me.Ilst.Images.SetKeyName(25, "UnUse")
        Me.Ilst.Images.SetKeyName(26, "Cut")
        Me.Ilst.Images.SetKeyName(27, "Past")
        Me.Ilst.Images.SetKeyName(28, "Default")
        Me.Ilst.Images.SetKeyName(29, "Create")
        Me.Ilst.Images.SetKeyName(30, "FuJian")
        Me.Ilst.Images.SetKeyName(31, "Closed")
        Me.Ilst.Images.SetKeyName(32, "Export")
        Me.Ilst.Images.SetKeyName(33, "BatchEdit")
        Me.Ilst.Images.SetKeyName(34, "Check")
        Me.Ilst.Images.SetKeyName(35, "UnCheck")
        Me.Ilst.Images.SetKeyName(36, "Exits")
        Me.Ilst.Images.SetKeyName(37, "ForbidMsg.ico")
        Me.Ilst.Images.SetKeyName(38, "verifydialog.ico")
        Me.Ilst.Images.SetKeyName(39, "ZuoFei")
        Me.Ilst.Images.SetKeyName(40, "UnZuoFei")
        Me.Ilst.Images.SetKeyName(41, "ViewDown")
        Me.Ilst.Images.SetKeyName(42, "ViewUp")
        Me.Ilst.Images.SetKeyName(43, "Query")
        '
        'BaseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(877, 383)
        Me.Controls.Add(Me.TS)
        Me.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Name = "BaseForm"
        Me.Text = "BaseForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents TS As System.Windows.Forms.ToolStrip
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Ilst As System.Windows.Forms.ImageList
End Class
